Imports Intuit.Ipp.Data
Imports Meadow2QBO

''' <summary>
''' File › Settings (General, QB Files, Entity and the map forms) behind the licence check, against
''' the QuickBooks Online, Intuit sign-in and Meadow stand-ins.
''' </summary>
<Collection("UI")>
Public Class SettingsTests

    Private ReadOnly shop As New Shop

    ''' <summary>
    ''' Opens Settings from Main's File menu, lets work drive it (answer gives the replies to the
    ''' message boxes on the way) and closes it.
    ''' </summary>
    Private Function OpenSettings(work As Action(Of AppSettingsTree), Optional answer As Func(Of String, DialogResult) = Nothing,
                                  Optional otherForm As Func(Of Form, DialogResult) = Nothing) As Dialogs
        Dim main = shop.ShowMain()
        Dim dialogs As New Dialogs(Function(dialog, text)
                                       Dim settings = TryCast(dialog, AppSettingsTree)
                                       If settings Is Nothing Then
                                           If text Is Nothing AndAlso otherForm IsNot Nothing Then Return otherForm(dialog)
                                           Return If(text IsNot Nothing AndAlso answer IsNot Nothing, answer(text), DialogResult.OK)
                                       End If
                                       work(settings)
                                       If Not settings.IsDisposed Then settings.Close()
                                       Return DialogResult.None
                                   End Function)
        main.menuFileSettingsTree.PerformClick()
        If Not main.IsDisposed Then main.Close()
        dialogs.Dispose()
        Return dialogs
    End Function

    Private Shared Sub ShowPage(settings As AppSettingsTree, page As String)
        settings.tvSettings.SelectedNode = settings.tvSettings.Nodes(0).Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = page)
    End Sub

    ''' <summary>Picks the shop's entity on the Entity page and waits for its QuickBooks lists.</summary>
    Private Shared Sub PickEntity(settings As AppSettingsTree)
        ShowPage(settings, "Entity")
        settings.lbEntity.SelectedIndex = 0
        PumpUntil(Function() settings.lblQBFileStatus.Text = "Green Leaf LLC" AndAlso settings.cmbFeesItem.Items.Count > 0)
    End Sub

    <Fact>
    Public Sub Entity_PickingASavedEntityLoadsTheCompanyListsAndItsChoices()
        Dim customers As String() = Nothing, fees As Object = Nothing, nonInventory As Integer
        OpenSettings(Sub(settings)
                         PickEntity(settings)
                         customers = settings.cmbSalesRecCustomer.Items.Cast(Of Object).Select(Function(c) CStr(CObj(c).FullyQualifiedName)).ToArray()
                         fees = settings.cmbFeesItem.SelectedValue
                         nonInventory = settings.qboNonInventoryItemList.Count
                     End Sub)

        Assert.Contains("Meadow Sales", customers)
        Assert.Equal(shop.Ids("Fees"), fees)
        Assert.Equal(2, nonInventory)
    End Sub

End Class
