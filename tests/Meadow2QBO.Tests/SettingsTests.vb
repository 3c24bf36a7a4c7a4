Imports Intuit.Ipp.Data
Imports Meadow2QBO

''' <summary>
''' File › Settings (General, QB Files, Entity and the map forms) behind the licence check, against
''' the QuickBooks Online, Intuit sign-in and Meadow stand-ins.
''' </summary>
<Collection("UI")>
Public Class SettingsTests

    ''' <summary>
    ''' xUnit builds a new instance of the test class for each fact, so each test gets a Shop
    ''' freshly built by its constructor.
    ''' </summary>
    Private ReadOnly shop As New Shop

    ''' <summary>
    ''' Opens Settings from Main's File menu, lets work drive it (answer gives the replies to the
    ''' message boxes on the way) and closes it.
    ''' </summary>
    Private Function OpenSettings(work As Action(Of AppSettingsTree, Dialogs), Optional answer As Func(Of String, DialogResult) = Nothing,
                                  Optional otherForm As Func(Of Form, DialogResult) = Nothing) As Dialogs
        ' ShowMain pumps messages once after showing Main, so the File menu item can be clicked at
        ' once.
        Dim main = shop.ShowMain()
        ' Declared before it is assigned so that the callback below can hand this same Dialogs
        ' object to work.
        Dim dialogs As Dialogs = Nothing
        ' The callback handles each dialog raised while the menu click runs. A form other than
        ' Settings that comes with no text goes to otherForm when one is given. A message with
        ' text goes to answer when one is given. Anything else is answered OK.
        dialogs = New Dialogs(Function(dialog, text)
                                       Dim settings = TryCast(dialog, AppSettingsTree)
                                       If settings Is Nothing Then
                                           If text Is Nothing AndAlso otherForm IsNot Nothing Then Return otherForm(dialog)
                                           Return If(text IsNot Nothing AndAlso answer IsNot Nothing, answer(text), DialogResult.OK)
                                       End If
                                       ' work runs while Settings is up, so its controls are live.
                                       ' It also gets dialogs so it can look at the messages shown
                                       ' so far.
                                       work(settings, dialogs)
                                       ' Lets list loads the work started finish while their messages are still answered.
                                       Dim settled = Date.Now.AddSeconds(1)
                                       PumpUntil(Function() Date.Now > settled)
                                       ' Closed here only if work has not already closed or
                                       ' disposed it.
                                       If Not settings.IsDisposed Then settings.Close()
                                       Return DialogResult.None
                                   End Function)
        ' The click returns only after the callback has driven and closed Settings. The tests read
        ' the values they captured only after OpenSettings returns.
        main.menuFileSettingsTree.PerformClick()
        If Not main.IsDisposed Then main.Close()
        ' Disposed before it is returned; callers still read its Messages and MessageContaining
        ' afterwards.
        dialogs.Dispose()
        Return dialogs
    End Function

    Private Shared Sub ShowPage(settings As AppSettingsTree, page As String)
        ' Pages are the children of the first root node. Single throws if no page, or more than
        ' one page, has this text, so a renamed page fails the test here.
        settings.tvSettings.SelectedNode = settings.tvSettings.Nodes(0).Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = page)
    End Sub

    ''' <summary>Picks the shop's entity on the Entity page and waits until its QuickBooks lists are loaded
    ''' and its saved choices restored: of the two list loads the pick starts, the one that restores them may end last.</summary>
    Private Sub PickEntity(settings As AppSettingsTree)
        ShowPage(settings, "Entity")
        ' The shop saves one entity, so index 0 is Green Leaf.
        settings.lbEntity.SelectedIndex = 0
        ' Equals compares the boxed SelectedValue with the string id, so a combo that is still
        ' empty (Nothing) reads as not ready yet.
        PumpUntil(Function() settings.lblQBFileStatus.Text = "Green Leaf LLC" AndAlso settings.btnEntityAddUpdate.Enabled AndAlso
                      Equals(settings.cmbFeesItem.SelectedValue, shop.Ids("Fees")))
    End Sub

    <Fact>
    Public Sub Entity_PickingASavedEntityLoadsTheCompanyListsAndItsChoices()
        ' These are filled inside the callback and asserted only after Settings has closed.
        Dim customers As String() = Nothing, fees As Object = Nothing, nonInventory As Integer
        OpenSettings(Sub(settings, dialogs)
                         PickEntity(settings)
                         ' Each item's FullyQualifiedName is read through late binding on Object,
                         ' whatever type the combo holds.
                         customers = settings.cmbSalesRecCustomer.Items.Cast(Of Object).Select(Function(c) CStr(CObj(c).FullyQualifiedName)).ToArray()
                         fees = settings.cmbFeesItem.SelectedValue
                         nonInventory = settings.qboNonInventoryItemList.Count
                     End Sub)

        Assert.Contains("Meadow Sales", customers)
        Assert.Equal(shop.Ids("Fees"), fees)
        ' Shop adds exactly two NonInventory items, Flower and Edible.
        Assert.Equal(2, nonInventory)
    End Sub

    <Fact>
    Public Sub General_SavesTheLogRetention_AndAFolderWithSettingsIsOffered()
        ' A unique folder per run keeps a leftover folder from being offered again.
        Dim otherFolder = Path.Combine(Path.GetTempPath(), "shared-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(otherFolder)
        ' Copying the settings file in under the name Meadow2QBO.XML is what makes the folder
        ' count as one that holds settings.
        File.Copy(strXMLAppSettingsFullFileName, Path.Combine(otherFolder, "Meadow2QBO.XML"))
        ' Every message with text gets No, so the offer of shared data is declined.
        Dim dialogs = OpenSettings(Sub(settings, shown)
                                       ShowPage(settings, "General")
                                       ' "abc" fails validation and raises the first expected
                                       ' message. "45" then saves without a message.
                                       settings.txtLogRetention.Text = "abc"
                                       settings.btnSave.PerformClick()
                                       settings.txtLogRetention.Text = "45"
                                       settings.btnSave.PerformClick()
                                       ' Entering a folder that holds settings raises the second
                                       ' message, the question about using shared data.
                                       settings.txtSharedFolder.Text = otherFolder
                                   End Sub, Function(text) DialogResult.No)

        ' Read back from the file, so 45 must have been saved and not only typed.
        Assert.Equal(45, New AppClassHelper.AppSettings(shop.Program.Folder).LogFileRetention)
        ' The array compares the whole message list in order, with vbLf line breaks inside the
        ' validation text.
        Assert.Equal({"Please correct the following validation issues:" & vbLf & vbLf & "Log Retention Days must be a positive integer.",
                      "Do you want to use the shared data found in the selected folder?"}, dialogs.Messages)
    End Sub

    <Fact>
    Public Sub QBFiles_ConnectSaveDuplicateRemove_AndTheRetentionCheck()
        ' The second realm gets its own company under the Qbo folder, with its own CompanyInfo.
        Dim second = "9130350000000000"
        StandIns.QboCompany.Create(shop.Qbo.Folder, second)
        Dim ctx = New Intuit.Ipp.Core.ServiceContext(second, Intuit.Ipp.Core.IntuitServicesType.QBO, New Intuit.Ipp.Security.OAuth2RequestValidator("t"))
        ' Pointing the base URL at the Qbo folder sends the DataService call to the local company
        ' data.
        ctx.IppConfiguration.BaseUrl.Qbo = shop.Qbo.Folder
        Call New Intuit.Ipp.DataService.DataService(ctx).Add(New CompanyInfo With {.CompanyName = "North Store LLC", .domain = "QBO"})
        Dim fields As String() = Nothing, saved As String() = Nothing, afterRemove As String() = Nothing
        Dim dialogs = OpenSettings(Sub(settings, shown)
                                       ShowPage(settings, "QB Files")
                                       ' Connecting fills the name, realm and version fields,
                                       ' which the fields assertion expects to belong to the
                                       ' second company.
                                       settings.btnQBOnLine.PerformClick()
                                       ' The connect completes while messages are pumped, so the
                                       ' test waits until the company name is filled.
                                       PumpUntil(Function() settings.txtQBCompanyName.Text <> "")
                                       fields = {settings.txtQBCompanyName.Text, settings.txtQBPathOrRealm.Text, settings.txtQBVersion.Text}
                                       settings.btnSaveQBFiles.PerformClick()
                                       ' Read from the file straight after the save, to prove the
                                       ' new company was written.
                                       saved = New AppClassHelper.AppSettings(shop.Program.Folder).QBOFileInfoList.Select(Function(f) f.QBCompanyname).ToArray()
                                       ShowPage(settings, "General")
                                       ' The invalid value raises the validation message asserted
                                       ' later. Setting 30 afterwards leaves a valid value in the
                                       ' field.
                                       settings.txtLogRetention.Text = "abc"
                                       settings.btnSave.PerformClick()
                                       settings.txtLogRetention.Text = "30"
                                       ShowPage(settings, "QB Files")
                                       ' Connecting the same company again must be refused; the
                                       ' test waits for the duplicate message.
                                       settings.btnQBOnLine.PerformClick()
                                       PumpUntil(Function() shown.MessageContaining("already been added") IsNot Nothing)
                                       ' Index 1 is North Store LLC, as the afterRemove assertion
                                       ' shows only Green Leaf LLC left.
                                       settings.lbQBFiles.SelectedIndex = 1
                                       settings.btnDelete.PerformClick()
                                       afterRemove = New AppClassHelper.AppSettings(shop.Program.Folder).QBOFileInfoList.Select(Function(f) f.QBCompanyname).ToArray()
                                   End Sub)

        Assert.Equal({"North Store LLC", second, "QBO"}, fields)
        ' Sorted, because only the set of saved names matters, not their order in the file.
        Assert.Equal({"Green Leaf LLC", "North Store LLC"}, saved.OrderBy(Function(n) n))
        Assert.Contains("Log Retention Days must be a positive integer.", dialogs.MessageContaining("Please correct the following validation issues:"))
        Assert.Equal({"Green Leaf LLC"}, afterRemove)
    End Sub

    <Fact>
    Public Sub Entity_UpdateSavesTheChoices()
        OpenSettings(Sub(settings, shown)
                         PickEntity(settings)
                         ' Swapping the fees item to Credit is the one change that Add/Update has
                         ' to save.
                         settings.cmbFeesItem.SelectedValue = shop.Ids("Credit")
                         settings.btnEntityAddUpdate.PerformClick()
                     End Sub)

        Dim saved = shop.SavedEntity()
        Assert.Equal(shop.Ids("Credit"), saved.QBFeesItemID)
        ' Every choice is still set, so the saved entity is not marked partial.
        Assert.False(saved.PartialEntityData)
        ' Updating keeps both product cross-references that Shop saved.
        Assert.Equal(2, saved.ProductXref.Count)
    End Sub

    <Fact>
    Public Sub Entity_MissingChoicesSaveAsPartial_AndRemoveTakesItOut()
        Dim partialEntity As AppClassHelper.MeadowEntity = Nothing
        Dim dialogs = OpenSettings(Sub(settings, shown)
                                       PickEntity(settings)
                                       ' Clear empties the form, so an entity given only a name
                                       ' lacks its Meadow ID.
                                       settings.btnEntityClear.PerformClick()
                                       settings.txtEntityName.Text = "Second Shop"
                                       settings.btnEntityAddUpdate.PerformClick()
                                       ' Read from the file, so the partial entity must have been
                                       ' written.
                                       partialEntity = New AppClassHelper.AppSettings(shop.Program.Folder).MeadowEntitySettings.Single(Function(e) e.EntityName = "Second Shop")
                                       ' The new entity is second in the list, after Green Leaf.
                                       settings.lbEntity.SelectedIndex = 1
                                       settings.btnEntityDelete.PerformClick()
                                       ShowPage(settings, "General")
                                       ' Saving from the General page writes the settings after
                                       ' the removal, which the last assertion reads back.
                                       settings.btnSave.PerformClick()
                                   End Sub, Function(text) If(text.StartsWith("Do you want to save"), DialogResult.Yes, DialogResult.OK))

        Assert.Contains("Meadow ID is required.", dialogs.MessageContaining("Do you want to save the changes with these validation issues"))
        Assert.True(partialEntity.PartialEntityData)
        ' A new partial entity gets the same starting date for receipts and for inventory
        ' adjustments.
        Assert.Equal(partialEntity.ReceiptLastProcessed, partialEntity.InvAdjustLastProcessed)
        Assert.Equal({"Green Leaf"}, New AppClassHelper.AppSettings(shop.Program.Folder).MeadowEntitySettings.Select(Function(e) e.EntityName))
    End Sub

    <Fact>
    Public Sub Entity_TestConnectionReportsSuccessAndAWrongKey()
        Dim dialogs = OpenSettings(Sub(settings, shown)
                                       PickEntity(settings)
                                       ' The first test uses the saved client key and must
                                       ' succeed. The second, with a wrong key, must fail, in that
                                       ' order.
                                       settings.btnTestAPIConnection.PerformClick()
                                       settings.txtAPIClientKey.Text = "wrong-key"
                                       settings.btnTestAPIConnection.PerformClick()
                                   End Sub)

        Assert.Equal("Connection to Meadow was successful.", dialogs.Messages(0))
        Assert.StartsWith("Connection to Meadow failed.", dialogs.Messages(1))
    End Sub

    <Fact>
    Public Sub Entity_VendorMapRejectsBlankAndDuplicateVendors()
        Dim cancels As New List(Of Boolean)
        Dim dialogs = OpenSettings(Sub(settings, shown)
                                       PickEntity(settings)
                                       ' Vendor rows are checked only with the vendor map turned
                                       ' on.
                                       settings.cbBillUseVendorMap.Checked = True
                                       Dim grid = settings.dgvVendorXref
                                       ' The second vendor differs from the first only in case and
                                       ' a trailing space. The third is blank.
                                       For Each vendor In {"NF Wholesale", "nf wholesale ", ""}
                                           Dim row = grid.Rows(grid.Rows.Add())
                                           row.Cells(0).Value = vendor
                                           row.Cells(1).Value = shop.Ids("North Farm")
                                       Next
                                       ' Rows 1 and 2 are validated; row 0 is the original that
                                       ' row 1 duplicates.
                                       For index = 1 To 2
                                           Dim e As New DataGridViewCellCancelEventArgs(0, index)
                                           ' CallPrivate runs the form's private handler by name,
                                           ' with fresh event args, so Cancel shows what the
                                           ' handler decided.
                                           CallPrivate(settings, "dgvVendorXref_RowValidating", grid, e)
                                           cancels.Add(e.Cancel)
                                       Next
                                   End Sub)

        ' Both rows are refused.
        Assert.Equal({True, True}, cancels)
        ' Row 1 counts as a duplicate despite its case and trailing space, and a blank vendor gets
        ' its own message.
        Assert.Equal({"Meadow Vendor 'NF Wholesale' is already in the cross reference table.", "The Meadow Vendor cannot be blank"}, dialogs.Messages)
    End Sub

    ''' <summary>Opens a map form from the entity's Invoice/Payments tab through its link.</summary>
    Private Shared Sub OpenMap(settings As AppSettingsTree, link As LinkLabel)
        ' The handler name is the link's Name plus "_LinkClicked", so a renamed link or handler
        ' breaks this call. The event is given the link's first Link.
        CallPrivate(settings, link.Name & "_LinkClicked", link, New LinkLabelLinkClickedEventArgs(link.Links(0)))
    End Sub

    <Fact>
    Public Sub MapProducts_RefreshAddsNewCategories_AndTheChoicesAreSavedWithTheEntity()
        ' "Vape " carries a trailing space, which the rows assertion expects to be trimmed to
        ' "Vape".
        shop.Meadow.Write("products", {New With {.id = 1, .name = "OG", .primaryCategory = New With {.id = 1, .name = "Flower"}},
                                       New With {.id = 2, .name = "Pen", .primaryCategory = New With {.id = 3, .name = "Vape "}}})
        Dim rows As String() = Nothing
        OpenSettings(Sub(settings, shown)
                                       PickEntity(settings)
                                       OpenMap(settings, settings.lnkMapProducts)
                                       ' Add/Update runs after the map form has closed, so the
                                       ' map's choices are saved with the entity.
                                       settings.btnEntityAddUpdate.PerformClick()
                                   End Sub,
                                   otherForm:=Function(form)
                                                  Dim map = CType(form, ProductItemMap)
                                                  map.btnRefresh.PerformClick()
                                                  rows = map.dgvProductMap.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)).ToArray()
                                                  ' Flower and Edible are already saved, so the
                                                  ' refreshed category Vape is row index 2.
                                                  Dim vape = map.dgvProductMap.Rows(2)
                                                  For Each column In {"QB Item", "QB Inventory Asset", "QB Cost of Goods Sold"}
                                                      ' The nested If maps each column to a shop id: QB
                                                      ' Item to Flower, QB Inventory Asset to Inventory
                                                      ' Asset, and QB Cost of Goods Sold to Cost of Goods
                                                      ' Sold.
                                                      vape.Cells(column).Value = shop.Ids(If(column = "QB Item", "Flower", If(column = "QB Inventory Asset", "Inventory Asset", "Cost of Goods Sold")))
                                                  Next
                                                  map.btnUpdate.PerformClick()
                                                  Return DialogResult.None
                                              End Function)

        Assert.Equal({"Edible", "Flower", "Vape"}, rows.OrderBy(Function(r) r))
        Assert.Equal(shop.Ids("Flower"), shop.SavedEntity().ProductXref.Single(Function(p) p.MeadowValue = "Vape").QBItemListID)
    End Sub

    <Fact>
    Public Sub MapPayments_RefreshAddsTypesAndMissingPayment_AndZeroDaysAreRefused()
        ' Two orders placed five days back at 19:00: one paid by gift card, and one with a grand
        ' total of 5 and no payments.
        shop.Meadow.Write("orders", {Shop.Order(1, Date.Today.AddDays(-5).AddHours(19), payments:={Shop.Payment("Gift Card", 10D)}),
                                     Shop.Order(2, Date.Today.AddDays(-5).AddHours(19), grandTotal:=5D)})
        Dim rows As String() = Nothing
        Dim dialogs = OpenSettings(Sub(settings, shown)
                                       PickEntity(settings)
                                       OpenMap(settings, settings.lnkMapPayments)
                                   End Sub,
                                   otherForm:=Function(form)
                                                  Dim map = CType(form, PaymentItemMap)
                                                  map.txtDaysForward.Text = "0"
                                                  ' The validating handler is called directly on "0".
                                                  ' The message it shows is the only one the test
                                                  ' expects.
                                                  CallPrivate(map, "txtDaysForward_Validating", map.txtDaysForward, New ComponentModel.CancelEventArgs())
                                                  ' A 30-day range reaches the orders placed five days
                                                  ' ago, so the refresh finds the Gift Card payment.
                                                  map.txtDaysForward.Text = "30"
                                                  map.btnRefresh.PerformClick()
                                                  rows = map.dgvPaymentItemMap.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)).ToArray()
                                                  ' Cancel closes the map without saving anything.
                                                  Return DialogResult.Cancel
                                              End Function)

        Assert.Equal({"Cash", "Debit", "Gift Card", "Missing Payment"}, rows.OrderBy(Function(r) r))
        Assert.Equal({"The Days Back greater than 0"}, dialogs.Messages)
    End Sub

    <Fact>
    Public Sub MapTaxes_RefreshAddsTaxKeys_AndUnmappedRowsAskBeforeSaving()
        ' Besides the saved sales tax, the order has an excise tax that has no mapping yet.
        shop.Meadow.Write("orders", {Shop.Order(1, Date.Today.AddDays(-5).AddHours(19), taxes:={Shop.SalesTax(1D), New With {.description = "Excise", .rate = 15D, .type = "excise", .included = True, .amount = 3D}})})
        Dim dialogs = OpenSettings(Sub(settings, shown)
                                       PickEntity(settings)
                                       OpenMap(settings, settings.lnkMapTaxes)
                                       settings.btnEntityAddUpdate.PerformClick()
                                   End Sub,
                                   answer:=Function(text) If(text.StartsWith("Not all items"), DialogResult.Yes, DialogResult.OK),
                                   otherForm:=Function(form)
                                                  Dim map = CType(form, TaxItemMap)
                                                  map.btnRefresh.PerformClick()
                                                  ' After the refresh the excise row has no QB tax
                                                  ' item, which triggers the question.
                                                  map.btnUpdate.PerformClick()
                                                  Return DialogResult.None
                                              End Function)

        Assert.Contains("Not all items have a QB Tax Item Selected", dialogs.Messages(0))
        ' The key joins description, rate, type and included with hyphens, with the rate at one
        ' decimal: 15 becomes "15.0".
        Assert.Equal({"Excise-15.0-excise-True", Shop.SalesTaxKey}, shop.SavedEntity().TaxItemXref.Select(Function(t) t.MeadowValue).OrderBy(Function(k) k))
    End Sub

    <Fact>
    Public Sub Save_AFailedWriteKeepsTheSavedFile()
        ' ChrW(1) is a control character that XML 1.0 cannot hold, so writing the settings must
        ' fail.
        appSettings.MeadowEntitySettings.Single().EntityName = "Green" & ChrW(1)

        ' ThrowsAny accepts any exception type.
        Assert.ThrowsAny(Of Exception)(Sub() appSettings.Save(strXMLAppSettingsFullFileName))

        ' The file read back still holds the last good name.
        Assert.Equal("Green Leaf", shop.SavedEntity().EntityName)
    End Sub

    <Fact>
    Public Sub MapForms_OpenForACompanyWithoutPaymentMethodsOrTaxItems()
        ' Removes every payment method, so the payments map opens with none to offer.
        For Each method In shop.Qbo.Query(Of PaymentMethod)("SELECT * FROM PaymentMethod")
            shop.Qbo.Helper().Delete(shop.Qbo.Ticket(), method)
        Next
        Dim maps As New List(Of String)
        OpenSettings(Sub(settings, shown)
                         PickEntity(settings)
                         OpenMap(settings, settings.lnkMapPayments)
                         ' As loaded for a company without service items.
                         settings.qbSalesTaxItemList.Clear()
                         OpenMap(settings, settings.lnkMapTaxes)
                     End Sub,
                     otherForm:=Function(form)
                                    maps.Add(form.Name)
                                    Return DialogResult.Cancel
                                End Function)

        ' Both map forms must have opened, payments first.
        Assert.Equal({"PaymentItemMap", "TaxItemMap"}, maps)
    End Sub

    <Fact>
    Public Sub MapTaxes_AnUnmappedRowDoesNotSkipTheDuplicateCheckOfLaterRows()
        ' An unmapped row goes first. The lowercase copy of the sales tax key goes last, so the
        ' duplicate check has to get past the blank row to reach it.
        shop.Entity.TaxItemXref.Insert(0, New AppClassHelper.MeadowXref With {.MeadowValue = "City Tax-1.0-sales-False", .QBListID = ""})
        shop.Entity.TaxItemXref.Add(New AppClassHelper.MeadowXref With {.MeadowValue = Shop.SalesTaxKey.ToLower, .QBListID = shop.Ids("Sales Tax")})
        ' Written to the file so that Settings loads these rows.
        shop.SaveSettings()
        Dim dialogs = OpenSettings(Sub(settings, shown)
                                       PickEntity(settings)
                                       OpenMap(settings, settings.lnkMapTaxes)
                                   End Sub,
                                   otherForm:=Function(form)
                                                  ' Update runs without a refresh, on exactly the rows
                                                  ' loaded from the settings.
                                                  CType(form, TaxItemMap).btnUpdate.PerformClick()
                                                  Return DialogResult.Cancel
                                              End Function)

        ' The lowercase key counts as a duplicate of the mixed-case one, and it is the only
        ' message shown.
        Assert.Equal({"The Meadow Tax '" & Shop.SalesTaxKey.ToLower & "' is already in the cross reference table."}, dialogs.Messages)
    End Sub

End Class
