Imports Intuit.Ipp.Data

''' <summary>
''' QBOnlineHelper's calls against the QuickBooks Online and Intuit sign-in stand-ins.
''' </summary>
<Collection("UI")>
Public Class QBOnlineHelperTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own empty company. The UI
    ''' collection keeps these tests from running in parallel, which matters because QboStandIn sets
    ''' a process-wide environment variable.
    ''' </summary>
    Private ReadOnly qbo As New QboStandIn

    <Fact>
    Public Sub GetList_ReturnsOnlyRowsMatchingTheFilter()
        ' Of the three classes, the inactive "Old" must be filtered out, while the sub-class
        ' "Retail:Medical Use" stays.
        qbo.Add(New [Class] With {.FullyQualifiedName = "Retail", .Active = True},
                New [Class] With {.FullyQualifiedName = "Old", .Active = False},
                New [Class] With {.FullyQualifiedName = "Retail:Medical Use", .Active = True})

        Dim classes = qbo.Helper().GetList(Of [Class])("SELECT * FROM Class WHERE Active = true", qbo.Ticket(), "Class")

        ' The names are sorted because the test does not rely on the order the query returns.
        Assert.Equal({"Retail", "Retail:Medical Use"}, classes.Select(Function(c) c.FullyQualifiedName).OrderBy(Function(n) n))
    End Sub

    <Fact>
    Public Sub GetList_PagesThroughMoreThan500RowsWithoutRepeats()
        ' 1203 rows take more than one page. The count of 1203 catches lost pages, and the
        ' distinct Id count catches rows fetched twice where pages overlap.
        qbo.Add(Enumerable.Range(1, 1203).Select(Function(i) New Customer With {.FullyQualifiedName = "Customer " & i, .Active = True}).ToArray())

        Dim customers = qbo.Helper().GetList(Of Customer)("SELECT * FROM Customer WHERE Active = true", qbo.Ticket(), "Customer")

        Assert.Equal(1203, customers.Count)
        Assert.Equal(1203, customers.Select(Function(c) c.Id).Distinct().Count())
    End Sub

    <Fact>
    Public Sub IsListItemValid_IsTrueOnlyForExactlyOneMatch()
        ' Two active items share the name Edible and differ only in type, so the name query for
        ' Edible matches two rows.
        qbo.Add(New Item With {.FullyQualifiedName = "Flower", .Type = ItemTypeEnum.NonInventory, .Active = True},
                New Item With {.FullyQualifiedName = "Edible", .Type = ItemTypeEnum.NonInventory, .Active = True},
                New Item With {.FullyQualifiedName = "Edible", .Type = ItemTypeEnum.Service, .Active = True})
        Dim helper = qbo.Helper()

        ' True needs exactly one match: Flower has one, Edible has two and Gear has none.
        Assert.True(helper.IsListItemValid(Of Item)("SELECT * FROM Item WHERE FullyQualifiedName = 'Flower'", qbo.Ticket()))
        Assert.False(helper.IsListItemValid(Of Item)("SELECT * FROM Item WHERE FullyQualifiedName = 'Edible'", qbo.Ticket()))
        Assert.False(helper.IsListItemValid(Of Item)("SELECT * FROM Item WHERE FullyQualifiedName = 'Gear'", qbo.Ticket()))
    End Sub

    <Fact>
    Public Sub Add_ThenFindByID_GivesTheStoredInvoice()
        Dim customer = qbo.Add(New Customer With {.FullyQualifiedName = "Meadow Sales", .Active = True})
        Dim helper = qbo.Helper()
        ' The lines are 100 sales, 100 description-only and 8.50 sales. A total of 108.50
        ' therefore shows the description-only line is not counted.
        Dim invoice As New Invoice With {.CustomerRef = New ReferenceType With {.Value = customer.Id}, .TxnDate = #2026-12-01#, .TxnDateSpecified = True,
            .Line = {New Line With {.Amount = 100D, .DetailType = LineDetailTypeEnum.SalesItemLineDetail, .AnyIntuitObject = New SalesItemLineDetail},
                     New Line With {.Amount = 100D, .DetailType = LineDetailTypeEnum.DescriptionOnly, .AnyIntuitObject = New DescriptionLineDetail},
                     New Line With {.Amount = 8.5D, .DetailType = LineDetailTypeEnum.SalesItemLineDetail, .AnyIntuitObject = New SalesItemLineDetail}}}

        Dim added = helper.Add(qbo.Ticket(), invoice)
        Dim found = helper.FindByID(qbo.Ticket(), New Invoice With {.Id = added.Id})

        ' Add returns the stored invoice with the DocNumber it was given, and FindByID returns
        ' that same number.
        Assert.False(String.IsNullOrEmpty(added.DocNumber))
        Assert.Equal(108.5D, found.TotalAmt)
        Assert.Equal(added.DocNumber, found.DocNumber)
        ' CustomerRef.name is filled in from the stored customer, though only the customer's Id
        ' was sent.
        Assert.Equal("Meadow Sales", found.CustomerRef.name)
        ' The first line keeps its SalesItemLineDetail type through the round trip.
        Assert.IsType(Of SalesItemLineDetail)(found.Line(0).AnyIntuitObject)
    End Sub

    <Fact>
    Public Sub Update_StoresTheChangeAndRefusesAStaleCopy()
        Dim vendor = qbo.Add(New Vendor With {.DisplayName = "North Farm", .Active = True})
        Dim helper = qbo.Helper()
        ' vendor keeps the SyncToken it was read with, while Update returns a copy carrying a new
        ' token.
        vendor.DisplayName = "North Farm Supply"

        Dim updated = helper.Update(qbo.Ticket(), vendor)

        Assert.Equal("North Farm Supply", qbo.Query(Of Vendor)("SELECT * FROM Vendor WHERE Id = '" & vendor.Id & "'").Single().DisplayName)
        Assert.NotEqual(vendor.SyncToken, updated.SyncToken)
        ' Sending vendor again with its old SyncToken is refused, because the stored row has moved
        ' on.
        Assert.ThrowsAny(Of Exception)(Function() helper.Update(qbo.Ticket(), vendor))
    End Sub

    <Fact>
    Public Sub Delete_RemovesTheRowFromLaterQueries()
        ' The two entries share a DocNumber, so the query after the delete shows that only the
        ' passed entry went.
        Dim entry = qbo.Add(New JournalEntry With {.DocNumber = "Sales COGS", .TxnDate = #2026-12-01#})
        qbo.Add(New JournalEntry With {.DocNumber = "Sales COGS", .TxnDate = #2026-12-02#})

        Dim deleted = qbo.Helper().Delete(qbo.Ticket(), entry)

        Assert.Equal(entry.Id, deleted.Id)
        Assert.Equal({"2026-12-02"}, qbo.Query(Of JournalEntry)("SELECT * FROM JournalEntry WHERE DocNumber = 'Sales COGS'").Select(Function(j) j.TxnDate.ToString("yyyy-MM-dd")))
    End Sub

    <Fact>
    Public Sub GetPDF_WritesAPdfFile()
        Dim customer = qbo.Add(New Customer With {.FullyQualifiedName = "Meadow Sales", .Active = True})
        ' The invoice gets a DocNumber when added, and the PDF must carry that number as text.
        Dim invoice = qbo.Add(New Invoice With {.CustomerRef = New ReferenceType With {.Value = customer.Id}})
        Dim outFile = Path.Combine(qbo.Folder, "invoice.pdf")

        qbo.Helper().GetPDF(qbo.Ticket(), invoice, outFile)

        Dim pdf = File.ReadAllText(outFile)
        ' "%PDF-" is the header that every PDF file starts with.
        Assert.StartsWith("%PDF-", pdf)
        Assert.Contains(invoice.DocNumber, pdf)
    End Sub

    <Fact>
    Public Sub GetPaymentList_KeepsBothEndsOfTheDateRange()
        ' Two days fall just outside the range (Nov 30 and Dec 4) and two on its ends (Dec 1 and
        ' Dec 3). Only the two ends come back, so both bounds are inclusive.
        For Each day In {#2026-11-30#, #2026-12-01#, #2026-12-03#, #2026-12-04#}
            qbo.Add(New BillPayment With {.TxnDate = day, .TxnDateSpecified = True})
        Next

        Dim payments = qbo.Helper().getPaymentList(#2026-12-01#, #2026-12-03#, qbo.Ticket())

        Assert.Equal({#2026-12-01#, #2026-12-03#}, payments.Select(Function(p) p.TxnDate).OrderBy(Function(d) d))
    End Sub

    <Fact>
    Public Sub CompanyPreferencesAndInfo_ReadTheCompanyAndFailWhenItHasNone()
        Dim helper = qbo.Helper()
        ' A new company has neither preferences nor company info, so both calls throw with these
        ' fixed messages.
        Assert.Equal("There was an error accessing QuickBooks Online Company Preferences.",
                     Assert.ThrowsAny(Of Exception)(Function() helper.GetQBOCompanyPreferences(qbo.Ticket())).Message)
        Assert.Equal("There was an error accessing QuickBooks Online Company Info.",
                     Assert.ThrowsAny(Of Exception)(Function() helper.GetQBOCompanyInfo(qbo.Ticket())).Message)

        ' Once the rows exist, the same calls read them back.
        qbo.Add(New Preferences With {.AccountingInfoPrefs = New CompanyAccountingPrefs With {.ClassTrackingPerTxn = True, .ClassTrackingPerTxnSpecified = True}})
        qbo.Add(New CompanyInfo With {.CompanyName = "Green Leaf LLC", .domain = "QBO"})

        Assert.True(helper.GetQBOCompanyPreferences(qbo.Ticket()).AccountingInfoPrefs.ClassTrackingPerTxn)
        Assert.Equal("Green Leaf LLC", helper.GetQBOCompanyInfo(qbo.Ticket()).CompanyName)
    End Sub

    <Fact>
    Public Sub GetAuthTicketInfo_RefreshesSavedTokens()
        ' The ticket carries the fixed "access" and "refresh" tokens from Ticket.
        Dim ticket = qbo.Ticket()

        Dim refreshed = Finish(Function() qbo.Helper().getAuthTicketInfo(ticket))

        ' The same ticket object is updated in place: both tokens are replaced and the company's
        ' realm is set.
        Assert.Same(ticket, refreshed)
        Assert.Equal(qbo.Realm, refreshed.realmId)
        Assert.NotEqual("access", refreshed.authTicket)
        Assert.NotEqual("refresh", refreshed.refreshToken)
    End Sub

    <Fact>
    Public Sub GetAuthTicketInfo_SignsInThroughTheBrowserWhenNothingIsSaved()
        ' An empty ticket has no tokens to refresh, so getAuthTicketInfo signs in through the
        ' browser instead.
        Dim signedIn = Finish(Function() qbo.Helper().getAuthTicketInfo(New QBOnlineHelper.QBOnlineHelper.AuthTicketInfo))

        Assert.Equal(qbo.Realm, signedIn.realmId)
        Assert.False(String.IsNullOrEmpty(signedIn.authTicket))
        Assert.False(String.IsNullOrEmpty(signedIn.refreshToken))
    End Sub

    <Fact>
    Public Sub GetAuthTicketInfo_SignsInAgainWhenTheRefreshIsUnauthorized()
        ' The refresh token is blank, the realm is one the company does not have, and the refresh
        ' is unauthorized. So the helper signs in again, and the ticket takes the company's realm.
        Dim ticket As New QBOnlineHelper.QBOnlineHelper.AuthTicketInfo With {.realmId = "old realm", .authTicket = "access", .refreshToken = " "}

        Dim signedIn = Finish(Function() qbo.Helper().getAuthTicketInfo(ticket))

        Assert.Equal(qbo.Realm, signedIn.realmId)
        Assert.False(String.IsNullOrWhiteSpace(signedIn.refreshToken))
    End Sub

    <Fact>
    Public Sub EscapeText_EscapesSingleQuotesForQueryLiterals()
        qbo.Add(New Vendor With {.DisplayName = "Joe's Farm", .Active = True})
        Dim helper = qbo.Helper()

        ' EscapeText puts a backslash before each single quote, so the name can sit inside a
        ' quoted query literal.
        Assert.Equal("Joe\'s Farm", helper.EscapeText("Joe's Farm"))
        ' The escaped literal finds exactly the one vendor.
        Assert.Single(helper.GetList(Of Vendor)("SELECT * FROM Vendor WHERE DisplayName = '" & helper.EscapeText("Joe's Farm") & "'", qbo.Ticket()))
    End Sub

End Class
