Imports Intuit.Ipp.Data
Imports Meadow2QBO

''' <summary>
''' Process Bills behind the licence check: Meadow purchase orders become QuickBooks Online bills.
''' </summary>
<Collection("UI")>
Public Class BillsTests

    Private ReadOnly shop As New Shop
    Private ReadOnly day1 As Date = Date.Today.AddDays(-2)
    Private ReadOnly day2 As Date = Date.Today.AddDays(-1)

    ''' <summary>
    ''' Builds one purchase order in Meadow's JSON shape, created at 19:00 UTC on the given day,
    ''' with lines of 100 and 40, an excise total of 15 and a shipping fee of 5, so its bill totals
    ''' 100 + 40 + 15 + 5 = 160.
    ''' </summary>
    Private Shared Function PurchaseOrder(id As Integer, day As Date, vendor As String, Optional invoiceNumber As String = "INV-1") As Object
        Return New With {.id = id, .createdAt = day.AddHours(19).ToString("yyyy-MM-dd'T'HH:mm:ss'Z'"), .externalInvoiceNumber = invoiceNumber,
            .vendor = New With {.name = vendor, .contactName = "Sam Grower", .phone = "555-0100", .email = "sam@example.com",
                                .street1 = "1 Farm Rd", .city = "Salinas", .state = "CA", .postalCode = "93901"},
            .caExciseTotal = 15D, .shippingHandlingFee = 5D,
            .lineItems = {New With {.primaryCategory = New With {.id = 1, .name = "Flower"}, .subtotal = 100D, .caExciseTotal = 15D},
                          New With {.primaryCategory = New With {.id = 2, .name = "Edible"}, .subtotal = 40D, .caExciseTotal = 0D}}}
    End Function

    Private Function Bills() As List(Of Bill)
        ' Ordering by TxnDate puts the day1 order first, so posted(0) is the older purchase order.
        Return shop.Qbo.Query(Of Bill)("SELECT * FROM Bill").OrderBy(Function(b) b.TxnDate).ToList()
    End Function

    Private Shared Function Accounts(bill As Bill) As String()
        ' Each line becomes "accountId:amount" with two decimals; a line whose detail is not
        ' account-based expense makes the helper throw and the test fail.
        Return bill.Line.Select(Function(l) CType(l.AnyIntuitObject, AccountBasedExpenseLineDetail).AccountRef.Value & ":" & l.Amount.ToString("0.00")).ToArray()
    End Function

    <Fact>
    Public Sub ProcessBills_PostsEachPurchaseOrderAndAddsAMissingVendor()
        shop.Meadow.Write("purchase-orders", {PurchaseOrder(501, day1, "North Farm"), PurchaseOrder(502, day2, "South Grow: Wholesale")})

        shop.Click("btnProcessBills", "Bills processing is completed")

        Dim posted = Bills()
        ' With the default settings a bill's DocNumber is the purchase-order id; the vendor-map
        ' test turns BillMeadowIDRefNum off and gets the external invoice number instead.
        Assert.Equal({"501", "502"}, posted.Select(Function(b) b.DocNumber))
        Assert.Equal({day1, day2}, posted.Select(Function(b) b.TxnDate))
        ' Category subtotals go to Inventory Asset in line order (100, 40), then the excise total
        ' to Excise COGS (15) and the shipping fee to Shipping (5).
        Assert.Equal({shop.Ids("Inventory Asset") & ":100.00", shop.Ids("Inventory Asset") & ":40.00", shop.Ids("Excise COGS") & ":15.00", shop.Ids("Shipping") & ":5.00"},
                     Accounts(posted(0)))
        Assert.Equal(160D, posted(0).TotalAmt)
        Assert.Equal(shop.Ids("North Farm"), posted(0).VendorRef.Value)
        ' "South Grow: Wholesale" is added under the text before the colon, while North Farm
        ' already exists and is only referenced.
        Dim added = shop.Qbo.Query(Of Vendor)("SELECT * FROM Vendor WHERE DisplayName = 'South Grow'").Single()
        Assert.Equal(added.Id, posted(1).VendorRef.Value)
        ' State and postal code share the third address line, so "CA" and "93901" give "CA 93901".
        Assert.Equal({"Sam Grower", "555-0100", "sam@example.com", "1 Farm Rd", "Salinas", "CA 93901"},
                     {added.ContactName, added.PrimaryPhone.FreeFormNumber, added.PrimaryEmailAddr.Address, added.BillAddr.Line1, added.BillAddr.Line2, added.BillAddr.Line3})
        ' The saved last-processed date moves to the newest posted order's day, day2.
        Assert.Equal(day2, shop.SavedEntity().BillLastProcessed)
    End Sub

    <Fact>
    Public Sub VendorMap_PostsTheMappedVendorAndTheExternalInvoiceNumber()
        shop.Entity.BillUseVendorMap = True
        shop.Entity.BillMeadowIDRefNum = False
        shop.Entity.VendorXref.Add(New AppClassHelper.MeadowXref With {.MeadowValue = "NF Wholesale", .QBListID = shop.Ids("North Farm")})
        shop.SaveSettings()
        ' The map entry is "NF Wholesale" but the order says "nf wholesale", so the lookup must
        ' ignore case to find North Farm.
        shop.Meadow.Write("purchase-orders", {PurchaseOrder(501, day1, "nf wholesale", "NF-77")})

        shop.Click("btnProcessBills", "Bills processing is completed")

        Dim bill = Bills().Single()
        Assert.Equal({shop.Ids("North Farm"), "NF-77"}, {bill.VendorRef.Value, bill.DocNumber})
        Assert.Empty(shop.Qbo.Query(Of Vendor)("SELECT * FROM Vendor WHERE DisplayName = 'nf wholesale'"))
    End Sub

    <Fact>
    Public Sub CutoffOnTheBillProcessedDate_PostsNothing()
        shop.Meadow.Write("purchase-orders", {PurchaseOrder(501, day1, "North Farm")})

        Dim dialogs = shop.Click("btnProcessBills", "Bills processing is completed",
                                 Sub(main)
                                     main.cbCutoffDate.Checked = True
                                     ' A cutoff equal to the last processed date is refused with a
                                     ' message, and no order is fetched or posted.
                                     main.dtCutoffDate.Value = shop.Entity.BillLastProcessed
                                 End Sub)

        Assert.Equal("Cutoff date is on or before the last processed date (" & shop.Entity.BillLastProcessed.ToShortDateString & ")", dialogs.Messages(0))
        Assert.Empty(Bills())
    End Sub

    <Fact>
    Public Sub SecondRun_AddsNoSecondBill()
        shop.Meadow.Write("purchase-orders", {PurchaseOrder(501, day1, "North Farm")})
        ' Both runs are limited to day1, so the second one finds the bill by its ref and vendor
        ' and only logs it.
        Dim singleDay = Sub(main As MainBehindLicence)
                            main.cbSingleDate.Checked = True
                            main.dtBills.Value = day1
                            main.dtBills.Checked = True
                        End Sub
        shop.Click("btnProcessBills", "Bills processing is completed", singleDay)

        shop.Click("btnProcessBills", "Bills processing is completed", singleDay)

        Assert.Single(Bills())
        Assert.Contains("Bill Ref 501 for Vendor North Farm already exists", shop.Program.Log())
    End Sub

    <Fact>
    Public Sub ProcessSelected_PostsTheTickedBills()
        shop.Meadow.Write("purchase-orders", {PurchaseOrder(501, day1, "North Farm")})

        ' Process Selected with only Bills ticked ends with its own completion message, not the
        ' one for Process Bills.
        shop.Click("btnProcessSelected", "Processing is completed", Sub(main) main.cbProcessBills.Checked = True)

        Assert.Equal({"501"}, Bills().Select(Function(b) b.DocNumber))
        Assert.Equal(day2, shop.SavedEntity().BillLastProcessed)
    End Sub

    <Fact>
    Public Sub PurchaseOrderWithoutVendor_StopsTheFetchAndPostsNothing()
        ' The second order has no vendor, which stops the whole fetch, so even the valid first
        ' order is not posted.
        shop.Meadow.Write("purchase-orders", {PurchaseOrder(501, day1, "North Farm"),
                                              New With {.id = 502, .createdAt = day2.AddHours(19).ToString("yyyy-MM-dd'T'HH:mm:ss'Z'"), .vendor = CType(Nothing, Object)}})

        Dim dialogs = shop.Click("btnProcessBills", "Bills processing is completed")

        Assert.Equal(2, dialogs.Messages.Count)
        Assert.Empty(Bills())
        ' The saved date still equals the one set before the run, since nothing was posted.
        Assert.Equal(shop.Entity.BillLastProcessed, shop.SavedEntity().BillLastProcessed)
    End Sub

    <Fact>
    Public Sub VendorAddRefused_TheBillIsNotPostedAndTheVendorNotLoggedAsAdded()
        ' A blank vendor name makes the Vendor add fail, and the bill that needed that vendor is
        ' then skipped.
        shop.Meadow.Write("purchase-orders", {PurchaseOrder(501, day1, "")})

        Dim dialogs = shop.Click("btnProcessBills", "Bills processing is completed")

        Assert.NotNull(dialogs.MessageContaining("Error adding Vendor"))
        Assert.DoesNotContain("has been added to QuickBooks", shop.Program.Log())
        Assert.Empty(Bills())
        Assert.Equal(shop.Entity.BillLastProcessed, shop.SavedEntity().BillLastProcessed)
    End Sub

End Class
