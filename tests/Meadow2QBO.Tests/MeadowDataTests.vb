Imports Meadow2QBO
Imports MeadowAPIHelper

''' <summary>
''' The MeadowData rules that the posting rests on, against the Meadow API stand-in server.
''' </summary>
<Collection("UI")>
Public Class MeadowDataTests

    Private ReadOnly shop As New Shop
    Private ReadOnly day As Date = #2026-12-10#
    ''' <summary>
    ''' One MeadowData serves the whole test, and its summary lists build up across loads. That is
    ''' why the tests clear them before loading again.
    ''' </summary>
    Private ReadOnly data As New MeadowData

    Public Sub New()
        ' Points the program-wide MeadowAPI at this shop's Meadow server, so the loads below fetch
        ' its orders and returns.
        AppMethodHelper.MeadowAPI = New MeadowAPI(shop.Meadow.ClientKey, False)
    End Sub

    Private Sub Load(Optional adjust As Integer = 0)
        adjustLocalTime = adjust
        ' The range from day to day + 1 covers both business days that an order near midnight can
        ' land on.
        data.ReturnsData(shop.Entity, day, day.AddDays(1))
        data.SalesData(shop.Entity, day, day.AddDays(1))
        ' adjustLocalTime is program-wide, so it is set back to 0 and the rest of the test runs
        ' unshifted.
        adjustLocalTime = 0
    End Sub

    ''' <summary>
    ''' Single throws unless exactly one summary has that receipt date and exactly one of its
    ''' payments has that Meadow name.
    ''' </summary>
    Private Function Payment(onDay As Date, name As String) As AppClassHelper.PaymentXref
        Return data.PaymentSummaryList.Single(Function(s) s.ReceiptDate = onDay).PaymentList.Single(Function(p) p.MeadowValue = name)
    End Function

    <Fact>
    Public Sub BusinessDay_IsArizonaTimeMovedByAdjustLocalTime()
        ' 06:30Z on Dec 11 is 23:30 on Dec 10 in Arizona, so with no adjustment the sale belongs
        ' to Dec 10. Shifting by −1 moves the window back an hour, and the same order lands on Dec
        ' 11 for both sales and payments.
        shop.Meadow.Write("orders", {Shop.Order(1, #2026-12-11 06:30:00#, lines:={Shop.Line("Flower", 10D)}, payments:={Shop.Payment("Cash", 10D)})})

        Load()
        Assert.Equal(day, data.SalesSummaryList.Single().BusinessDay)

        data.SalesSummaryList.Clear()
        data.PaymentSummaryList.Clear()
        Load(-1)
        Assert.Equal(day.AddDays(1), data.SalesSummaryList.Single().BusinessDay)
        Assert.Equal(day.AddDays(1), data.PaymentSummaryList.Single().ReceiptDate)
    End Sub

    <Fact>
    Public Sub Returns_AreSeparateOnlyWhenShownAndComeOffTheirPaymentTypeTaxAndCost()
        ' The return takes back $30 of Flower costing $12, with $2.55 tax, and refunds $32.55 in
        ' cash.
        shop.Meadow.Write("orders", {Shop.Order(1, day.AddHours(19), lines:={Shop.Line("Flower", 100D, 0D, 40D)}, payments:={Shop.Payment("Cash", 108.5D)}, taxes:={Shop.SalesTax(8.5D)})})
        shop.Meadow.Write("order-returns", {Shop.OrderReturn(5, day.AddHours(20), "Cash", 32.55D, "Flower", 30D, 12D, Shop.SalesTax(2.55D))})

        Load()
        Dim row = data.SalesSummaryList.Single()
        ' Returns stay separate: sales are 100, returns 30, and cost is 40 − 12 = 28.
        Assert.Equal({100D, 30D, 28D}, {row.TxnSales, row.TxnReturns, row.TxnLineCOGS})
        ' Cash is 108.50 − 32.55 = 75.95 and tax is 8.50 − 2.55 = 5.95, so the return is netted
        ' off both.
        Assert.Equal(75.95D, Payment(day, "Cash").Amount)
        Assert.Equal(5.95D, data.PaymentSummaryList.Single().TaxList.Single(Function(t) t.MeadowValue = Shop.SalesTaxKey).Amount)

        shop.Entity.ShowReturn = False
        data.SalesSummaryList.Clear()
        data.PaymentSummaryList.Clear()
        Load()
        row = data.SalesSummaryList.Single()
        ' With ShowReturn off, the return is netted into sales: 100 − 30 = 70, with no separate
        ' returns.
        Assert.Equal({70D, 0D}, {row.TxnSales, row.TxnReturns})
    End Sub

    <Fact>
    Public Sub Payments_MissingPaymentAndDebitRoundUp()
        shop.Entity.DebitRoundUp = True
        shop.Entity.DebitRoundUpInterval = 1
        ' Rounding each debit up to a whole dollar gives 40.25 → 41, or 0.75, and 19.60 → 20, or
        ' 0.40, for 1.15 in all. Reaching that sum needs the lowercase "debit" to count as Debit.
        ' Order 3 has no payment, so its 12.50 grand total becomes a Missing Payment.
        shop.Meadow.Write("orders", {
            Shop.Order(1, day.AddHours(19), lines:={Shop.Line("Flower", 40D)}, payments:={Shop.Payment("Debit", 40.25D, 0.5D)}),
            Shop.Order(2, day.AddHours(19), lines:={Shop.Line("Flower", 20D)}, payments:={Shop.Payment("debit", 19.6D)}),
            Shop.Order(3, day.AddHours(19), lines:={Shop.Line("Flower", 12D)}, grandTotal:=12.5D)})

        Load()

        Assert.Equal(1.15D, data.PaymentSummaryList.Single().PaymentList.Sum(Function(p) p.DebitRoundUpAmount))
        Assert.Equal(0.5D, Payment(day, "Debit").FeeAmount)
        Assert.Equal(0.5D, data.PaymentSummaryList.Single().PayTypeFees)
        Assert.Equal(12.5D, Payment(day, "Missing Payment").Amount)
        Assert.Empty(data.ValidationErrors)
    End Sub

    <Fact>
    Public Sub OrderDiscounts_SplitAdultAndMedical_AndUnmappedCategoriesAndTaxesAreReported()
        ' Order discounts are summed per side, 3 adult and 1 medical. They are kept apart from the
        ' 4 line discount on the adult Flower line.
        shop.Meadow.Write("orders", {
            Shop.Order(1, day.AddHours(19), lines:={Shop.Line("Flower", 40D, 4D)}, payments:={Shop.Payment("Cash", 36D)}, discountsTotal:=3D),
            Shop.Order(2, day.AddHours(19), isMedical:=True, lines:={Shop.Line("Vape", 20D)}, payments:={Shop.Payment("Cash", 19D)}, discountsTotal:=1D,
                       taxes:={New With {.description = "Excise", .rate = 15D, .type = "excise", .included = True, .amount = 3D}})})

        Load()

        Dim summary = data.PaymentSummaryList.Single()
        Assert.Equal({3D, 1D}, {summary.OrderDiscountsAdult, summary.OrderDiscountsMedical})
        Assert.Equal(4D, data.SalesSummaryList.Single(Function(r) Not r.Medical).TxnLineDiscount)
        ' The tax key joins four parts with hyphens: description, the rate with one decimal, type
        ' and included. Here that is Excise, 15 → 15.0, excise and True.
        Assert.Equal({"Meadow Product Type 'Vape' is not mapped to a QuickBooks Item.", "Meadow Tax 'Excise-15.0-excise-True' is not mapped to a QuickBooks Tax Item."},
                     data.ValidationErrors)
    End Sub

End Class
