Imports Intuit.Ipp.Data
Imports Meadow2QBO
Imports Meadow2QBO.AppClassHelper

''' <summary>
''' A store set up for the program behind the licence check: a QuickBooks Online stand-in company
''' holding the lists an entity uses, a Meadow organization on the stand-in server, and the settings
''' file with that company and one complete entity.
''' </summary>
Public Class Shop

    ''' <summary>
    ''' Each Shop gets its own company, program folder and Meadow server.
    ''' </summary>
    Public ReadOnly Qbo As New QboStandIn
    Public ReadOnly Program As New BehindLicence
    Public ReadOnly Meadow As New MeadowStandIn
    Public ReadOnly Entity As MeadowEntity
    ''' <summary>
    ''' Maps the names given below to the Ids that Qbo.Add returns, so tests can look up any list
    ''' entry by its name.
    ''' </summary>
    Public ReadOnly Ids As New Dictionary(Of String, String)

    ''' <summary>
    ''' classTracking turns on class tracking per transaction and gives the entity the Store 1
    ''' class; without it, QBClassID is empty.
    ''' </summary>
    Public Sub New(Optional classTracking As Boolean = False)
        Qbo.Add(New Preferences With {.AccountingInfoPrefs = New CompanyAccountingPrefs With {
            .ClassTrackingPerTxn = classTracking, .ClassTrackingPerTxnSpecified = True, .BookCloseDate = #2020-12-31#, .BookCloseDateSpecified = True}})
        Qbo.Add(New CompanyInfo With {.CompanyName = "Green Leaf LLC", .domain = "QBO"})
        ' Qbo.Add returns the stored object, whose Id is recorded under the given name.
        Ids("Customer") = Qbo.Add(New Customer With {.FullyQualifiedName = "Meadow Sales", .Active = True}).Id
        Ids("Class") = Qbo.Add(New [Class] With {.FullyQualifiedName = "Store 1", .Active = True}).Id
        For Each name In {"Flower", "Edible"}
            Ids(name) = Qbo.Add(New Item With {.FullyQualifiedName = name, .Type = ItemTypeEnum.NonInventory, .Active = True}).Id
        Next
        ' Service items that the entity's item choices point to; "Sales Tax" is also the QB item
        ' for the saved tax mapping.
        For Each name In {"Fees", "Credit", "Adjustment", "Loyalty", "Sales Tax Offset", "Discount", "Returns", "Sales Tax", "CM Payment", "CM Offset"}
            Ids(name) = Qbo.Add(New Item With {.FullyQualifiedName = name, .Type = ItemTypeEnum.Service, .Active = True}).Id
        Next
        ' Each tuple pairs an account name with its account type.
        For Each account In {("Inventory Asset", AccountTypeEnum.OtherCurrentAsset), ("Undeposited Funds", AccountTypeEnum.OtherCurrentAsset),
                             ("Cost of Goods Sold", AccountTypeEnum.CostofGoodsSold), ("Checking", AccountTypeEnum.Bank),
                             ("Accounts Payable", AccountTypeEnum.AccountsPayable), ("Excise COGS", AccountTypeEnum.CostofGoodsSold),
                             ("Shipping", AccountTypeEnum.Expense)}
            Ids(account.Item1) = Qbo.Add(New Account With {.FullyQualifiedName = account.Item1, .AccountType = account.Item2, .Active = True}).Id
        Next
        For Each name In {"Cash", "Debit Card"}
            Ids(name) = Qbo.Add(New PaymentMethod With {.Name = name, .Active = True}).Id
        Next
        Ids("North Farm") = Qbo.Add(New Vendor With {.DisplayName = "North Farm", .Active = True}).Id

        ' Every choice is filled in, so the entity is complete: PartialEntityData is False.
        Entity = New MeadowEntity With {
            .Id = Guid.NewGuid(), .EntityName = "Green Leaf", .PartialEntityData = False, .MeadowID = "1234",
            .MeadowAPIClientKey = Meadow.ClientKey, .QBRealmID = Qbo.Realm, .QBClassID = If(classTracking, Ids("Class"), ""),
            .QBReceiptCustomerItemID = Ids("Customer"), .QBFeesItemID = Ids("Fees"), .QBCreditItemID = Ids("Credit"),
            .QBAdjustmentItemID = Ids("Adjustment"), .QBLoyaltyItemID = Ids("Loyalty"), .QBTotalSalesOffsetItemID = Ids("Sales Tax Offset"),
            .QBDiscountItemID = Ids("Discount"), .QBReturnItemID = Ids("Returns"), .ShowDiscount = True, .ShowReturn = True,
            .BreakoutAdultMedical = False, .DetailSalesCOGS = True, .ExciseInCOGS = False, .DebitRoundUp = False, .DebitRoundUpInterval = 1,
            .QBBillAPAccountID = Ids("Accounts Payable"), .QBBillExciseCOGSAccountID = Ids("Excise COGS"), .QBBillShipHandleAccountID = Ids("Shipping"),
            .BillMeadowIDRefNum = True, .BillUseVendorMap = False,
            .ReceiptLastProcessed = Date.Today.AddDays(-3), .BillLastProcessed = Date.Today.AddDays(-3)}
        For Each name In {"Flower", "Edible"}
            Entity.ProductXref.Add(New ProductXref With {.MeadowValue = name, .QBItemListID = Ids(name), .QBInventoryAssetListID = Ids("Inventory Asset"),
                .QBCostOfGoodsSoldListID = Ids("Cost of Goods Sold"), .QBCOGSAdultListID = Ids("Cost of Goods Sold"), .QBCOGSMedicalListID = Ids("Cost of Goods Sold")})
        Next
        ' Each tuple is the Meadow payment name, the QB payment method and the deposit account;
        ' Missing Payment is mapped like Cash.
        For Each map In {("Cash", "Cash", "Undeposited Funds"), ("Debit", "Debit Card", "Checking"), ("Missing Payment", "Cash", "Undeposited Funds")}
            Entity.PaymentItemXref.Add(New PaymentXref With {.MeadowValue = map.Item1, .QBPaymentMethodListID = Ids(map.Item2),
                .QBDepositAccountListID = Ids(map.Item3), .QBCMPaymentItemListID = Ids("CM Payment"), .QBCMPaymentOffsetListID = Ids("CM Offset")})
        Next
        ' SalesTaxKey matches what SalesTax builds: "Sales Tax", rate 8.5, type sales, not
        ' included.
        Entity.TaxItemXref.Add(New MeadowXref With {.MeadowValue = SalesTaxKey, .QBListID = Ids("Sales Tax")})

        appSettings.LogFileRetention = 30
        appSettings.QBOFileInfoList.Add(New QBFileInfo With {.Id = Guid.NewGuid(), .QBCompanyname = "Green Leaf LLC", .QBPathOrRealm = Qbo.Realm,
                                                           .QBVersion = "QBO", .Active = True, .AuthTicket = "access", .RefreshToken = "refresh"})
        ' Writes the file that Main and Settings load.
        SaveSettings()
    End Sub

    ''' <summary>
    ''' Format: description-rate-type-included.
    ''' </summary>
    Public Const SalesTaxKey As String = "Sales Tax-8.5-sales-False"

    ''' <summary>Writes the settings file with the shop's entity as it now stands.</summary>
    Public Sub SaveSettings()
        ' Removing by Id before adding keeps one copy of the entity when the settings are saved
        ' again after a test changes Entity.
        appSettings.MeadowEntitySettings.RemoveAll(Function(e) e.Id = Entity.Id)
        appSettings.MeadowEntitySettings.Add(Entity)
        appSettings.Save(strXMLAppSettingsFullFileName)
        ' Reloading from appFolder makes the in-memory settings match what was just written.
        appSettings = New AppSettings(appFolder)
    End Sub

    ''' <summary>The entity as the settings file now holds it.</summary>
    Public Function SavedEntity() As MeadowEntity
        ' Read fresh from the file on each call; Single throws if the entity is missing or saved
        ' twice.
        Return New AppSettings(appFolder).MeadowEntitySettings.Single(Function(e) e.Id = Entity.Id)
    End Function

    ''' <summary>Main, shown behind the licence check, with the shop's entity selected.</summary>
    Public Function ShowMain() As MainBehindLicence
        Dim main As New MainBehindLicence
        main.Show()
        ' DoEvents runs the pending messages after Show, so Main is ready before callers use it.
        Application.DoEvents()
        Return main
    End Function

    ''' <summary>A Meadow order JSON object created at a UTC time.</summary>
    Public Shared Function Order(id As Integer, createdAt As Date, Optional isMedical As Boolean = False, Optional lines As Object() = Nothing,
                                 Optional payments As Object() = Nothing, Optional taxes As Object() = Nothing,
                                 Optional discountsTotal As Decimal = 0, Optional grandTotal As Decimal = 0) As Object
        ' The date is formatted with a literal Z and is not converted, so callers pass clock
        ' values already meant as UTC. Date.Today.AddDays(-5).AddHours(19) becomes 19:00:00Z five
        ' days back. Credits, loyalty and adjustment are always 0.
        Return New With {.id = id, .createdAt = createdAt.ToString("yyyy-MM-dd'T'HH:mm:ss'Z'"), .isMedical = isMedical,
            .customerGrandTotal = grandTotal, .discountsTotal = discountsTotal, .creditsTotal = 0D, .loyaltyTotal = 0D, .adjustmentAmount = 0D,
            .lineItems = If(lines, {}), .payments = If(payments, {}), .taxes = If(taxes, {})}
    End Function

    Public Shared Function Line(category As String, subtotal As Decimal, Optional discount As Decimal = 0, Optional cost As Decimal = 0) As Object
        ' The category id is always 1; only its name differs between lines.
        Return New With {.primaryCategory = New With {.id = 1, .name = category}, .subtotalPrice = subtotal, .discountTotal = discount, .costTotal = cost}
    End Function

    Public Shared Function Payment(name As String, amount As Decimal, Optional fee As Decimal = 0) As Object
        ' finalAmount equals amount and feeAmount equals fee, with no percentage fee.
        Return New With {.name = name, .amount = amount, .finalAmount = amount, .fee = fee, .feePercent = 0D, .feeAmount = fee}
    End Function

    Public Shared Function SalesTax(amount As Decimal) As Object
        Return New With {.description = "Sales Tax", .rate = 8.5D, .type = "sales", .included = False, .amount = amount}
    End Function

    ''' <summary>
    ''' Shows Main, lets the test set it up, clicks the named button and answers every message box OK
    ''' until the run's last message.
    ''' </summary>
    Public Function Click(buttonName As String, lastMessage As String, Optional setUp As Action(Of MainBehindLicence) = Nothing) As Dialogs
        Dim main = ShowMain()
        setUp?.Invoke(main)
        ' Every dialog, form or message, is answered OK.
        Dim dialogs As New Dialogs(Function(dialog, text) DialogResult.OK)
        ' The search covers nested controls. Single throws if no button has the name, or more than
        ' one does.
        Dim button = CType(main.Controls.Find(buttonName, True).Single(), Button)
        ' The message names the button, so a disabled button is reported clearly before the click.
        Assert.True(button.Enabled, buttonName & " is enabled")
        button.PerformClick()
        ' The run may end after the click returns, so the test waits for its last message.
        PumpUntil(Function() dialogs.MessageContaining(lastMessage) IsNot Nothing)
        main.Close()
        dialogs.Dispose()
        Return dialogs
    End Function

    ''' <summary>A Meadow order return JSON object: one returned line and its tax, refunded on a payment type.</summary>
    Public Shared Function OrderReturn(id As Integer, createdAt As Date, paymentType As String, refundTotal As Decimal, category As String,
                                       refund As Decimal, restockedCost As Decimal, tax As Object, Optional isMedical As Boolean = False) As Object
        ' orderId is always 1. There is exactly one returned line and one tax.
        Return New With {.id = id, .orderId = 1, .createdAt = createdAt.ToString("yyyy-MM-dd'T'HH:mm:ss'Z'"), .isMedical = isMedical,
            .paymentTypeName = paymentType, .refundTotal = refundTotal, .creditsTotal = 0D, .loyaltyTotal = 0D,
            .lineItems = {New With {.primaryCategory = New With {.id = 1, .name = category}, .refundAmount = refund, .restockedCost = restockedCost}},
            .taxes = {tax}}
    End Function

End Class
