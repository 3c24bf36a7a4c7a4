Imports MeadowAPIHelper

''' <summary>
''' The program's Meadow client against the Meadow API stand-in server.
''' </summary>
<Collection("UI")>
Public Class MeadowAPITests

    ''' <summary>
    ''' The server is built for organization 1234, which is the only organization the connection
    ''' check accepts below.
    ''' </summary>
    Private ReadOnly meadow As New MeadowStandIn(1234)

    <Fact>
    Public Sub GetOrders_TakesTheBusinessDayOnArizonaTimeMovedByAdjustLocalTime()
        ' Times are UTC and Arizona is UTC−7 all year. So order 1 falls at 23:30 on Dec 9, order 2
        ' at 05:00 on Dec 10, order 3 at 23:30 on Dec 10 and order 4 at 00:30 on Dec 11.
        meadow.Write("orders", {Shop.Order(1, #2026-12-10 06:30:00#), Shop.Order(2, #2026-12-10 12:00:00#),
                                Shop.Order(3, #2026-12-11 06:30:00#), Shop.Order(4, #2026-12-11 07:30:00#)})
        Dim client As New MeadowAPI(meadow.ClientKey, False)

        Assert.Equal({2L, 3L}, client.GetOrders(#2026-12-10#, #2026-12-10#, 0, 0).Select(Function(o) o.id))
        ' An adjustment of +1 shifts the day's window to 08:00Z–08:00Z, taking in order 4. An
        ' adjustment of −1 shifts it to 06:00Z–06:00Z, taking in order 1 and dropping order 3.
        Assert.Equal({2L, 3L, 4L}, client.GetOrders(#2026-12-10#, #2026-12-10#, 0, 1).Select(Function(o) o.id))
        Assert.Equal({1L, 2L}, client.GetOrders(#2026-12-10#, #2026-12-10#, 0, -1).Select(Function(o) o.id))
    End Sub

    <Fact>
    Public Sub GetProducts_ReadsEveryPage()
        ' There are 120 products. Product 1's category index is 1 Mod 3 = 1, which gives "Edible",
        ' as the last assertion checks.
        meadow.Write("products", Enumerable.Range(1, 120).Select(Function(i) New With {.id = i, .name = "Product " & i,
            .primaryCategory = New With {.id = i Mod 3, .name = {"Flower", "Edible", "Vape"}(i Mod 3)}}))

        Dim products = New MeadowAPI(meadow.ClientKey, False).GetProducts()

        ' All 120 ids in order show that no page was skipped or repeated.
        Assert.Equal(Enumerable.Range(1, 120).Select(Function(i) CLng(i)), products.Select(Function(p) p.id))
        Assert.Equal("Edible", products(0).primaryCategory.name)
    End Sub

    <Fact>
    Public Sub IsValidMeadowAPIConnection_FailsForAWrongKeyOrOrganization()
        Assert.True(New MeadowAPI(meadow.ClientKey, False).isValidMeadowAPIConnection("1234"))
        Assert.False(New MeadowAPI(meadow.ClientKey, False).isValidMeadowAPIConnection("99"))
        Assert.False(New MeadowAPI("wrong-key", False).isValidMeadowAPIConnection("1234"))
    End Sub

End Class
