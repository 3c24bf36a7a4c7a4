Imports MeadowAPIHelper

''' <summary>
''' Meadow data for one entity and date range, summarized per business day for posting: sales rows per
''' product category (SalesSummaryList), one payment summary per day (PaymentSummaryList) and the
''' purchase orders (POList). It reads through AppMethodHelper.MeadowAPI; business days follow
''' AppMethodHelper.adjustLocalTime. Mapping gaps found on the way go to ValidationErrors.
''' </summary>
Public Class MeadowData

    Public Property SalesSummaryList As New List(Of SalesSummary)
    Public Property PaymentSummaryList As New List(Of PaymentSummary)
    Public Property POList As New List(Of PurchaseOrderSummary)
    Public Property ValidationErrors As New List(Of String)

    Public Class SalesSummary
        Public Property BusinessDay As Date
        Public Property Medical As Boolean
        Public Property ProductType As String
        Public Property TxnSales As Decimal
        Public Property TxnLineDiscount As Decimal
        Public Property TxnReturns As Decimal
        Public Property TxnLineCOGS As Decimal
    End Class

    Public Class PaymentSummary
        Public Property ReceiptDate As Date
        Public Property OrderDiscountsAdult As Decimal
        Public Property OrderDiscountsMedical As Decimal
        Public Property PayTypeFees As Decimal
        Public Property Credits As Decimal
        Public Property Adjustments As Decimal
        Public Property Loyalty As Decimal
        Public Property TaxList As New List(Of MeadowXref)
        Public Property PaymentList As New List(Of PaymentXref)
    End Class

    Public Class PurchaseOrderSummary
        Public Property BillDate As Date
        Public Property PurchaseOrderID As String
        Public Property ExternalInvoiceNumber As String
        Public Property VendorName As String
        ''' <summary>The vendor's row of VendorTable: name, contact, phone, email, address.</summary>
        Public Property VendorRow As DataRow
        Public Property Lines As New List(Of PurchaseOrderLine)
        Public Property TotalExcise As Decimal
        Public Property ShipHandle As Decimal
    End Class

    Public Class PurchaseOrderLine
        Public Property ProductType As String
        Public Property Cost As Decimal
        Public Property Excise As Decimal
    End Class

    Public Property VendorTable As DataTable = NewVendorTable()

    Public Const MissingPayment As String = "Missing Payment"

    ''' <summary>
    ''' Order returns of the range: refunds per category on the return's business day (TxnReturns
    ''' when the entity shows returns separately, else taken off TxnSales), restocked cost off COGS,
    ''' and the refund taken off its payment type, taxes, credits and loyalty. Runs before SalesData.
    ''' </summary>
    Public Sub ReturnsData(entity As MeadowEntity, startDate As Date, endDate As Date)
        Dim showReturn = entity.ShowReturn IsNot Nothing AndAlso entity.ShowReturn
        For Each orderReturn In AppMethodHelper.MeadowAPI.GetOrderReturns(startDate.Date, endDate.Date, AppMethodHelper.adjustLocalTime)
            Dim day = MeadowAPI.BusinessDay(orderReturn.createdAt, AppMethodHelper.adjustLocalTime)
            For Each line In orderReturn.lineItems
                Dim row = SalesRow(entity, day, orderReturn.isMedical, line.primaryCategory.name)
                If showReturn Then
                    row.TxnReturns += line.refundAmount
                Else
                    row.TxnSales -= line.refundAmount
                End If
                row.TxnLineCOGS -= line.restockedCost
            Next
            Dim summary = PaymentDay(day)
            PaymentFor(entity, summary, orderReturn.paymentTypeName).Amount -= orderReturn.refundTotal
            For Each tax In orderReturn.taxes
                TaxFor(entity, summary, tax).Amount -= tax.amount
            Next
            summary.Credits -= orderReturn.creditsTotal
            summary.Loyalty -= orderReturn.loyaltyTotal
        Next
    End Sub

    ''' <summary>
    ''' Orders of the range, added to what ReturnsData left: gross sales, line discounts and cost per
    ''' category; order discounts split Adult/Medical; credits, adjustments, loyalty, fees, taxes and
    ''' payments per type. An order without payments is paid by "Missing Payment" for its grand total.
    ''' An order belongs to the business day of its creation time. Order discounts stay whole (the
    ''' invoice shows them only with ShowDiscount), and taxes included in prices are not taken out of
    ''' sales: in both cases the invoice's Sales Tax Offset line absorbs the difference.
    ''' </summary>
    Public Sub SalesData(entity As MeadowEntity, startDate As Date, endDate As Date)
        For Each order In AppMethodHelper.MeadowAPI.GetOrders(startDate.Date, endDate.Date, 0, AppMethodHelper.adjustLocalTime)
            Dim day = MeadowAPI.BusinessDay(order.createdAt, AppMethodHelper.adjustLocalTime)
            For Each line In order.lineItems
                Dim row = SalesRow(entity, day, order.isMedical, line.primaryCategory.name)
                row.TxnSales += line.subtotalPrice
                row.TxnLineDiscount += line.discountTotal
                row.TxnLineCOGS += line.costTotal
            Next
            Dim summary = PaymentDay(day)
            If order.isMedical Then
                summary.OrderDiscountsMedical += order.discountsTotal
            Else
                summary.OrderDiscountsAdult += order.discountsTotal
            End If
            summary.Credits += order.creditsTotal
            summary.Adjustments += order.adjustmentAmount
            summary.Loyalty += order.loyaltyTotal
            If order.payments.Count = 0 Then
                PaymentFor(entity, summary, MissingPayment).Amount += order.customerGrandTotal
            End If
            For Each payment In order.payments
                Dim paymentType = PaymentFor(entity, summary, payment.name)
                paymentType.Amount += payment.amount
                paymentType.FeeAmount += payment.feeAmount
                summary.PayTypeFees += payment.feeAmount
                ' Each debit payment is rounded up to the entity's interval; the round-up is moved
                ' from Cash onto Debit when the payments are posted.
                If paymentType.MeadowValue.ToUpper = "DEBIT" AndAlso entity.DebitRoundUp IsNot Nothing AndAlso entity.DebitRoundUp AndAlso
                    entity.DebitRoundUpInterval.GetValueOrDefault > 0 Then
                    Dim interval As Decimal = entity.DebitRoundUpInterval.Value
                    paymentType.DebitRoundUpAmount += Math.Ceiling(payment.amount / interval) * interval - payment.amount
                End If
            Next
            For Each tax In order.taxes
                TaxFor(entity, summary, tax).Amount += tax.amount
            Next
        Next
    End Sub

    ''' <summary>
    ''' Purchase orders of the range, one POList entry each, dated by their business day.
    ''' </summary>
    Public Sub PurchaseOrderData(entity As MeadowEntity, startDate As Date, endDate As Date)
        For Each purchaseOrder In AppMethodHelper.MeadowAPI.GetPurchaseOrders(startDate.Date, endDate.Date, AppMethodHelper.adjustLocalTime)
            Dim vendor = purchaseOrder.vendor
            Dim vendorRow = VendorTable.Rows.Cast(Of DataRow).FirstOrDefault(Function(r) r("name").ToString = vendor.name)
            If vendorRow Is Nothing Then
                Dim address = String.Join(", ", {vendor.street1, vendor.city, vendor.state & " " & vendor.postalCode}.Select(Function(s) If(s, "").Trim).Where(Function(s) s <> ""))
                vendorRow = VendorTable.Rows.Add(vendor.name, vendor.contactName, vendor.phone, vendor.email, address)
            End If
            Dim summary As New PurchaseOrderSummary With {
                .BillDate = MeadowAPI.BusinessDay(purchaseOrder.createdAt, AppMethodHelper.adjustLocalTime),
                .PurchaseOrderID = purchaseOrder.id.ToString,
                .ExternalInvoiceNumber = purchaseOrder.externalInvoiceNumber,
                .VendorName = vendor.name,
                .VendorRow = vendorRow,
                .TotalExcise = purchaseOrder.caExciseTotal,
                .ShipHandle = purchaseOrder.shippingHandlingFee}
            For Each line In purchaseOrder.lineItems
                summary.Lines.Add(New PurchaseOrderLine With {.ProductType = line.primaryCategory.name.Trim, .Cost = line.subtotal, .Excise = line.caExciseTotal})
            Next
            POList.Add(summary)
        Next
    End Sub

    Public Sub Close()
        SalesSummaryList.Clear()
        PaymentSummaryList.Clear()
        POList.Clear()
        VendorTable.Dispose()
    End Sub

    Private Shared Function NewVendorTable() As DataTable
        Dim table As New DataTable("Vendor")
        For Each column In {"name", "contact", "phone", "email", "address"}
            table.Columns.Add(column, GetType(String))
        Next
        Return table
    End Function

    Private Sub AddValidationError(message As String)
        If Not ValidationErrors.Contains(message) Then ValidationErrors.Add(message)
    End Sub

    Private Function SalesRow(entity As MeadowEntity, day As Date, medical As Boolean, category As String) As SalesSummary
        Dim productType = If(category, "").Trim
        Dim row = SalesSummaryList.Find(Function(x) x.BusinessDay = day AndAlso x.Medical = medical AndAlso x.ProductType = productType)
        If row Is Nothing Then
            row = New SalesSummary With {.BusinessDay = day, .Medical = medical, .ProductType = productType}
            SalesSummaryList.Add(row)
            If entity.ProductXref Is Nothing OrElse Not entity.ProductXref.Exists(Function(p) p.MeadowValue = productType AndAlso Not String.IsNullOrEmpty(p.QBItemListID)) Then
                AddValidationError("Meadow Product Type '" & productType & "' is not mapped to a QuickBooks Item.")
            End If
        End If
        Return row
    End Function

    Private Function PaymentDay(day As Date) As PaymentSummary
        Dim summary = PaymentSummaryList.Find(Function(x) x.ReceiptDate = day)
        If summary Is Nothing Then
            summary = New PaymentSummary With {.ReceiptDate = day}
            PaymentSummaryList.Add(summary)
        End If
        Return summary
    End Function

    ''' <summary>
    ''' The day's entry for a payment type, carrying the entity's mapping for it (matched ignoring case).
    ''' </summary>
    Private Function PaymentFor(entity As MeadowEntity, summary As PaymentSummary, name As String) As PaymentXref
        Dim paymentName = If(name, "").Trim
        Dim payment = summary.PaymentList.Find(Function(x) x.MeadowValue = paymentName)
        If payment Is Nothing Then
            Dim map = If(entity.PaymentItemXref, New List(Of PaymentXref)).Find(Function(x) String.Equals(x.MeadowValue, paymentName, StringComparison.OrdinalIgnoreCase))
            If map Is Nothing OrElse String.IsNullOrEmpty(map.QBPaymentMethodListID) OrElse String.IsNullOrEmpty(map.QBDepositAccountListID) Then
                AddValidationError("Meadow Payment Type '" & paymentName & "' is not mapped to a QuickBooks Payment Method and Deposit Account.")
                map = New PaymentXref
            End If
            payment = New PaymentXref With {.MeadowValue = paymentName, .QBPaymentMethodListID = map.QBPaymentMethodListID,
                .QBDepositAccountListID = map.QBDepositAccountListID, .QBCMPaymentItemListID = map.QBCMPaymentItemListID,
                .QBCMPaymentOffsetListID = map.QBCMPaymentOffsetListID, .Amount = 0, .FeeAmount = 0, .DebitRoundUpAmount = 0}
            summary.PaymentList.Add(payment)
        End If
        Return payment
    End Function

    ''' <summary>
    ''' The day's entry for a tax, keyed as TaxItemMap keys it: description-rate-type-included.
    ''' </summary>
    Private Function TaxFor(entity As MeadowEntity, summary As PaymentSummary, tax As MeadowAPI.Orders.Tax) As MeadowXref
        Dim key = tax.description & "-" & tax.rate & "-" & tax.type & "-" & tax.included.ToString
        Dim entry = summary.TaxList.Find(Function(x) x.MeadowValue = key)
        If entry Is Nothing Then
            Dim map = If(entity.TaxItemXref, New List(Of MeadowXref)).Find(Function(x) x.MeadowValue = key)
            If map Is Nothing OrElse String.IsNullOrEmpty(map.QBListID) Then
                AddValidationError("Meadow Tax '" & key & "' is not mapped to a QuickBooks Tax Item.")
                map = New MeadowXref
            End If
            entry = New MeadowXref With {.MeadowValue = key, .QBListID = map.QBListID, .Amount = 0}
            summary.TaxList.Add(entry)
        End If
        Return entry
    End Function

End Class
