Imports System.Net
Imports System.Text
Imports Newtonsoft.Json

Namespace Global.MeadowAPIHelper

    ''' <summary>
    ''' Client of the Meadow point-of-sale web API (JSON over HTTPS) for one organization's client key.
    ''' Every request carries the integrator's consumer key and the organization's client key. The
    ''' base URL is MEADOW_API_URL when that is set, else Meadow's production or sandbox host.
    ''' Meadow keeps its times in UTC; a business day runs on Arizona time (UTC-7), moved by
    ''' adjustLocalTime hours (+ is West and - is East of AZ).
    ''' </summary>
    Public Class MeadowAPI

        ''' <summary>
        ''' Sent as a header on every request by GetJson, next to the organization's client key.
        ''' </summary>
        Private Const ConsumerKey As String = "meadow2qbo-integrator"
        ''' <summary>
        ''' Hours by which business-day midnight runs ahead in UTC. DayWindow adds it and
        ''' BusinessDay subtracts it, so a time fetched inside a window maps back to a day within
        ''' the same range.
        ''' </summary>
        Private Const ArizonaUtcOffsetHours As Integer = 7
        Private ReadOnly clientKey As String
        Private ReadOnly baseUrl As String

        ''' <summary>
        ''' The base URL is fixed when the object is built, so a later change to MEADOW_API_URL has
        ''' no effect on an existing instance.
        ''' </summary>
        Public Sub New(clientKey As String, isSandbox As Boolean)
            Me.clientKey = clientKey
            ' A non-empty MEADOW_API_URL overrides the sandbox flag entirely.
            baseUrl = Environment.GetEnvironmentVariable("MEADOW_API_URL")
            If String.IsNullOrEmpty(baseUrl) Then
                baseUrl = If(isSandbox, "https://api-staging.getmeadow.com", "https://api.getmeadow.com")
            End If
            ' Every path begins with "/", so trimming the trailing slash stops a base ending in
            ' "/" from producing a double slash before "/api/v1/...".
            baseUrl = baseUrl.TrimEnd("/"c)
        End Sub

        ''' <summary>
        ''' True when the keys are accepted and belong to the organization meadowID. Refused keys give
        ''' False; other failures throw.
        ''' </summary>
        Public Function isValidMeadowAPIConnection(meadowID As String) As Boolean
            Try
                ' GetJson throws WebException for any non-success status. Only 401 and 403 become
                ' False below, so timeouts, server errors and malformed JSON reach the caller.
                Dim org = JsonConvert.DeserializeObject(Of Organization)(GetJson("/api/v1/organization"))
                ' The id is compared as text, so meadowID must be its plain decimal form: "42"
                ' matches id 42, but "042" or " 42" does not.
                Return org IsNot Nothing AndAlso org.id.ToString = meadowID
            Catch ex As WebException When TypeOf ex.Response Is HttpWebResponse AndAlso
                (CType(ex.Response, HttpWebResponse).StatusCode = HttpStatusCode.Unauthorized OrElse
                 CType(ex.Response, HttpWebResponse).StatusCode = HttpStatusCode.Forbidden)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Orders created on the business days startDate to endDate (both inclusive), after the order
        ''' id startingAfter (0 for all).
        ''' </summary>
        Public Function GetOrders(startDate As Date, endDate As Date, startingAfter As Integer, adjustLocalTime As Integer) As List(Of Orders.Order)
            ' A positive startingAfter is sent on the first request too, letting a caller resume
            ' after an order it already holds; 0 sends no cursor.
            Return GetPages(Of Orders.Order)("/api/v1/orders", DayWindow(startDate, endDate, adjustLocalTime), startingAfter)
        End Function

        ''' <summary>
        ''' Order returns created on the business days startDate to endDate (both inclusive).
        ''' </summary>
        Public Function GetOrderReturns(startDate As Date, endDate As Date, adjustLocalTime As Integer) As List(Of OrderReturns.OrderReturn)
            ' Returns and purchase orders always start from the first page.
            Return GetPages(Of OrderReturns.OrderReturn)("/api/v1/order-returns", DayWindow(startDate, endDate, adjustLocalTime), 0)
        End Function

        ''' <summary>
        ''' Purchase orders created on the business days startDate to endDate (both inclusive).
        ''' </summary>
        Public Function GetPurchaseOrders(startDate As Date, endDate As Date, adjustLocalTime As Integer) As List(Of PurchaseOrders.PurchaseOrder)
            Return GetPages(Of PurchaseOrders.PurchaseOrder)("/api/v1/purchase-orders", DayWindow(startDate, endDate, adjustLocalTime), 0)
        End Function

        Public Function GetProducts() As List(Of Products.Product)
            ' An empty query reads all products regardless of date; the URL then ends in "?" or
            ' "?&startingAfter=...".
            Return GetPages(Of Products.Product)("/api/v1/products", "", 0)
        End Function

        ''' <summary>
        ''' The business day (midnight) of a UTC time.
        ''' </summary>
        Public Shared Function BusinessDay(utcTime As Date, adjustLocalTime As Integer) As Date
            ' With adjustLocalTime 0, a UTC time of 06:00 on day D+1 becomes 23:00 on day D and so
            ' belongs to day D. With adjustLocalTime 1 the cut-off moves to 08:00 UTC.
            Return utcTime.AddHours(-ArizonaUtcOffsetHours - adjustLocalTime).Date
        End Function

        Private Shared Function DayWindow(startDate As Date, endDate As Date, adjustLocalTime As Integer) As String
            ' offset is the UTC hour at which each business day starts. With adjustLocalTime 0,
            ' days D to E give a window from D 07:00Z to E+1 07:00Z, which is how endDate becomes
            ' inclusive.
            Dim offset = ArizonaUtcOffsetHours + adjustLocalTime
            ' The Date's Kind is ignored: the calendar date is taken as a business day, and the
            ' literal Z marks the shifted time as UTC. The invariant culture fixes digits and
            ' separators on any locale, and EscapeDataString encodes the colons.
            Return "startDate=" & Uri.EscapeDataString(startDate.Date.AddHours(offset).ToString("yyyy-MM-dd'T'HH:mm:ss'Z'", Globalization.CultureInfo.InvariantCulture)) &
                "&endDate=" & Uri.EscapeDataString(endDate.Date.AddDays(1).AddHours(offset).ToString("yyyy-MM-dd'T'HH:mm:ss'Z'", Globalization.CultureInfo.InvariantCulture))
        End Function

        ''' <summary>
        ''' Reads every page of a list; Meadow hands out a page at a time and continues after the
        ''' last id seen.
        ''' </summary>
        Private Function GetPages(Of T As Entity)(path As String, query As String, startingAfter As Integer) As List(Of T)
            Dim items As New List(Of T)
            ' A value of 0 or less means the first request carries no startingAfter parameter.
            Dim after As Long = startingAfter
            Do
                ' Each page is requested with the cursor from the previous page, and items collect
                ' across all pages in the order received.
                Dim page = JsonConvert.DeserializeObject(Of Page(Of T))(GetJson(path & "?" & query & If(after > 0, "&startingAfter=" & after, "")))
                items.AddRange(page.data)
                ' Stopping on an empty page as well as on hasMore False keeps the loop from
                ' repeating the same cursor forever if the service reports more but returns
                ' nothing.
                If Not page.hasMore OrElse page.data.Count = 0 Then Exit Do
                ' The cursor is the id of the page's last item, so the next page continues after
                ' it.
                after = page.data.Last.id
            Loop
            Return items
        End Function

        Private Function GetJson(pathAndQuery As String) As String
            ' A new WebClient is created and disposed for each request, so no headers carry over
            ' between calls.
            Using client As New WebClient
                ' UTF-8 decoding keeps non-ASCII text in the JSON intact.
                client.Encoding = Encoding.UTF8
                client.Headers.Add("X-Consumer-Key", ConsumerKey)
                client.Headers.Add("X-Client-Key", clientKey)
                client.Headers.Add(HttpRequestHeader.Accept, "application/json")
                Return client.DownloadString(baseUrl & pathAndQuery)
            End Using
        End Function

        ''' <summary>
        ''' Base of every type GetPages can read; its id is the paging cursor.
        ''' </summary>
        Public Class Entity
            Public Property id As Long
        End Class

        ''' <summary>
        ''' data starts as an empty list, so a response without a data field ends paging instead of
        ''' failing on Count.
        ''' </summary>
        Private Class Page(Of T)
            Public Property data As New List(Of T)
            Public Property hasMore As Boolean
        End Class

        Private Class Organization
            Inherits Entity
            Public Property name As String
        End Class

        ''' <summary>
        ''' Category does not inherit Entity, so GetPages cannot read it. Its name defaults to "",
        ''' so a missing name reads as empty rather than Nothing.
        ''' </summary>
        Public Class Category
            Public Property id As Long
            Public Property name As String = ""
        End Class

        Public Class Orders

            Public Class Order
                Inherits Entity
                Public Property createdAt As Date
                Public Property isMedical As Boolean
                Public Property customerGrandTotal As Decimal
                Public Property discountsTotal As Decimal
                Public Property creditsTotal As Decimal
                Public Property loyaltyTotal As Decimal
                Public Property adjustmentAmount As Decimal
                ''' <summary>
                ''' These collections start empty, so an order whose JSON omits one of them can
                ''' still be iterated without a null check.
                ''' </summary>
                Public Property lineItems As New List(Of LineItem)
                Public Property payments As New List(Of Payment)
                Public Property taxes As New List(Of Tax)
            End Class

            Public Class LineItem
                Public Property primaryCategory As New Category
                Public Property subtotalPrice As Decimal
                Public Property discountTotal As Decimal
                Public Property costTotal As Decimal
            End Class

            Public Class Payment
                Public Property name As String
                Public Property amount As Decimal
                Public Property finalAmount As Decimal
                Public Property fee As Decimal
                Public Property feePercent As Decimal
                Public Property feeAmount As Decimal
            End Class

            Public Class Tax
                Public Property description As String
                Public Property rate As Decimal
                Public Property type As String
                Public Property included As Boolean
                Public Property amount As Decimal
            End Class

        End Class

        Public Class OrderReturns

            Public Class OrderReturn
                Inherits Entity
                Public Property orderId As Long
                Public Property createdAt As Date
                Public Property isMedical As Boolean
                Public Property paymentTypeName As String
                Public Property refundTotal As Decimal
                Public Property creditsTotal As Decimal
                Public Property loyaltyTotal As Decimal
                Public Property lineItems As New List(Of ReturnLineItem)
                ''' <summary>
                ''' Returns reuse the order Tax type, so tax fields deserialize the same way for
                ''' both.
                ''' </summary>
                Public Property taxes As New List(Of Orders.Tax)
            End Class

            Public Class ReturnLineItem
                ''' <summary>
                ''' Defaults to a new Category, so a return line without one still has an empty
                ''' name.
                ''' </summary>
                Public Property primaryCategory As New Category
                Public Property refundAmount As Decimal
                Public Property restockedCost As Decimal
            End Class

        End Class

        Public Class Products

            Public Class Product
                Inherits Entity
                Public Property name As String
                ''' <summary>
                ''' As on the line types, an absent category leaves an empty Category with name "".
                ''' </summary>
                Public Property primaryCategory As New Category
            End Class

        End Class

        Public Class PurchaseOrders

            Public Class PurchaseOrder
                Inherits Entity
                Public Property createdAt As Date
                Public Property externalInvoiceNumber As String
                ''' <summary>
                ''' A missing vendor object leaves an empty Vendor whose text fields are all "".
                ''' </summary>
                Public Property vendor As New Vendor
                Public Property caExciseTotal As Decimal
                Public Property shippingHandlingFee As Decimal
                Public Property lineItems As New List(Of PurchaseOrderLineItem)
            End Class

            ''' <summary>
            ''' Every field defaults to "", so callers can use vendor text without null checks when
            ''' the JSON omits a field.
            ''' </summary>
            Public Class Vendor
                Public Property name As String = ""
                Public Property contactName As String = ""
                Public Property phone As String = ""
                Public Property email As String = ""
                Public Property street1 As String = ""
                Public Property city As String = ""
                Public Property state As String = ""
                Public Property postalCode As String = ""
            End Class

            Public Class PurchaseOrderLineItem
                ''' <summary>
                ''' Same default as the other line types: an absent category gives an empty name.
                ''' </summary>
                Public Property primaryCategory As New Category
                Public Property subtotal As Decimal
                Public Property caExciseTotal As Decimal
            End Class

        End Class

    End Class

End Namespace
