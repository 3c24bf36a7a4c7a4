Imports Intuit.Ipp.Data
Imports Meadow2QBO

''' <summary>
''' Process Receipts and Process Selected behind the licence check, against the QuickBooks Online and
''' Meadow stand-ins.
''' </summary>
<Collection("UI")>
Public Class ReceiptsTests

    Private ReadOnly shop As New Shop
    Private ReadOnly day1 As Date = Date.Today.AddDays(-2)
    Private ReadOnly day2 As Date = Date.Today.AddDays(-1)

    ''' <summary>Noon on a business day, in UTC.</summary>
    Private Shared Function Noon(day As Date) As Date
        Return day.AddHours(19)
    End Function

    Private Sub WriteTwoDays()
        shop.Meadow.Write("orders", {
            Shop.Order(1, Noon(day1), lines:={Shop.Line("Flower", 100D, 10D, 40D)}, payments:={Shop.Payment("Cash", 98.5D)}, taxes:={Shop.SalesTax(8.5D)}),
            Shop.Order(2, Noon(day1), isMedical:=True, lines:={Shop.Line("Edible", 50D, 0D, 20D)}, payments:={Shop.Payment("Debit", 54.25D)}, taxes:={Shop.SalesTax(4.25D)}),
            Shop.Order(3, Noon(day2), lines:={Shop.Line("Flower", 60D, 0D, 25D)}, payments:={Shop.Payment("Debit", 65.1D)}, taxes:={Shop.SalesTax(5.1D)})})
        shop.Meadow.Write("order-returns", {Shop.OrderReturn(7, Noon(day2), "Cash", 32.55D, "Flower", 30D, 12D, Shop.SalesTax(2.55D))})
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
        Assert.Equal(152.75D, posted(0).TotalAmt)
        Dim payments = shop.Qbo.Query(Of Payment)("SELECT * FROM Payment")
        Assert.Equal({"1:Meadow Cash:98.5", "1:Meadow Debit:54.25", "2:Meadow Debit:65.1"},
                     payments.Select(Function(p) If(p.TxnDate = day1, "1", "2") & ":" & p.PaymentRefNum & ":" & p.TotalAmt).OrderBy(Function(s) s))
        Assert.Equal(posted(1).Id, payments.Single(Function(p) p.TxnDate = day2).Line(0).LinkedTxn(0).TxnId)
        Dim memo = shop.Qbo.Query(Of CreditMemo)("SELECT * FROM CreditMemo").Single()
        Assert.Equal(day2, memo.TxnDate)
        Assert.Equal({32.55D, -32.55D}, memo.Line.Select(Function(l) l.Amount))
        Dim cogs = shop.Qbo.Query(Of JournalEntry)("SELECT * FROM JournalEntry WHERE DocNumber = 'Sales COGS'").OrderBy(Function(j) j.TxnDate).ToList()
        Assert.Equal({day1, day2}, cogs.Select(Function(j) j.TxnDate))
        Assert.Equal(day2, shop.SavedEntity().ReceiptLastProcessed)
    End Sub

    <Fact>
    Public Sub ProcessSelected_PostsTheTickedReceipts()
        WriteTwoDays()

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
                                main.dtCutoffDate.Value = shop.Entity.ReceiptLastProcessed
                            End Sub)

        Assert.Equal("Cutoff Date is on or before the last processed Date (" & shop.Entity.ReceiptLastProcessed.ToShortDateString & ")", dialogs.Messages(0))
        Assert.Empty(Invoices())
        Assert.Equal(shop.Entity.ReceiptLastProcessed, shop.SavedEntity().ReceiptLastProcessed)
    End Sub

    <Fact>
    Public Sub UnmappedPaymentType_IsReportedAndNothingIsPosted()
        WriteTwoDays()
        shop.Meadow.Write("orders", {Shop.Order(1, Noon(day1), lines:={Shop.Line("Flower", 10D)}, payments:={Shop.Payment("Gift Card", 10D)})})

        Dim dialogs = shop.Click("btnProcessReceipts", "Invoice processing is completed with errors.")

        Assert.Contains("- Meadow Payment Type 'Gift Card' is not mapped", dialogs.MessageContaining("validation error(s)"))
        Assert.Empty(Invoices())
        Assert.Empty(shop.Qbo.Query(Of CreditMemo)("SELECT * FROM CreditMemo"))
    End Sub

    <Fact>
    Public Sub SecondRunOfADay_AddsNoSecondInvoice()
        WriteTwoDays()
        Dim singleDay = Sub(main As MainBehindLicence)
                            main.cbSingleDate.Checked = True
                            main.dtReceipts.Value = day1
                            main.dtReceipts.Checked = True
                        End Sub
        shop.Click("btnProcessReceipts", "Invoice processing is completed", singleDay)

        shop.Click("btnProcessReceipts", "Invoice processing is completed", singleDay)

        Assert.Equal({day1}, Invoices().Select(Function(i) i.TxnDate))
        Assert.Contains("already exists for " & day1.ToShortDateString & ". New Invoice is not added.", shop.Program.Log())
        Assert.Equal(shop.Entity.ReceiptLastProcessed, shop.SavedEntity().ReceiptLastProcessed)
    End Sub

    <Fact>
    Public Sub ReturnsOnlyDayWithAdultMedicalBreakout_CreditsCogsBackToInventory()
        shop.Qbo.Add(New Item With {.FullyQualifiedName = "Flower Adult Use", .Type = ItemTypeEnum.NonInventory, .Active = True})
        shop.Entity.BreakoutAdultMedical = True
        shop.Entity.GroupAdultMedicalBy = "Item"
        shop.Entity.ReceiptLastProcessed = day1
        shop.SaveSettings()
        shop.Meadow.Write("order-returns", {Shop.OrderReturn(7, Noon(day2), "Cash", 32.55D, "Flower", 30D, 12D, Shop.SalesTax(2.55D))})

        shop.Click("btnProcessReceipts", "Invoice processing is completed")

        Dim lines = shop.Qbo.Query(Of JournalEntry)("SELECT * FROM JournalEntry WHERE DocNumber = 'Sales COGS'").Single().Line _
            .Select(Function(l) CType(l.AnyIntuitObject, JournalEntryLineDetail)).ToList()
        Assert.Equal({"Debit " & shop.Ids("Inventory Asset"), "Credit " & shop.Ids("Cost of Goods Sold")},
                     lines.Select(Function(l) l.PostingType.ToString & " " & l.AccountRef.Value))
    End Sub

End Class
