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
    Private Function OpenSettings(work As Action(Of AppSettingsTree, Dialogs), Optional answer As Func(Of String, DialogResult) = Nothing,
                                  Optional otherForm As Func(Of Form, DialogResult) = Nothing) As Dialogs
        Dim main = shop.ShowMain()
        Dim dialogs As Dialogs = Nothing
        dialogs = New Dialogs(Function(dialog, text)
                                       Dim settings = TryCast(dialog, AppSettingsTree)
                                       If settings Is Nothing Then
                                           If text Is Nothing AndAlso otherForm IsNot Nothing Then Return otherForm(dialog)
                                           Return If(text IsNot Nothing AndAlso answer IsNot Nothing, answer(text), DialogResult.OK)
                                       End If
                                       work(settings, dialogs)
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
        OpenSettings(Sub(settings, dialogs)
                         PickEntity(settings)
                         customers = settings.cmbSalesRecCustomer.Items.Cast(Of Object).Select(Function(c) CStr(CObj(c).FullyQualifiedName)).ToArray()
                         fees = settings.cmbFeesItem.SelectedValue
                         nonInventory = settings.qboNonInventoryItemList.Count
                     End Sub)

        Assert.Contains("Meadow Sales", customers)
        Assert.Equal(shop.Ids("Fees"), fees)
        Assert.Equal(2, nonInventory)
    End Sub

    <Fact>
    Public Sub General_SavesTheLogRetention_AndAFolderWithSettingsIsOffered()
        Dim otherFolder = Path.Combine(Path.GetTempPath(), "shared-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(otherFolder)
        File.Copy(strXMLAppSettingsFullFileName, Path.Combine(otherFolder, "Meadow2QBO.XML"))
        Dim dialogs = OpenSettings(Sub(settings, shown)
                                       ShowPage(settings, "General")
                                       settings.txtLogRetention.Text = "45"
                                       settings.btnSave.PerformClick()
                                       settings.txtSharedFolder.Text = otherFolder
                                   End Sub, Function(text) DialogResult.No)

        Assert.Equal(45, New AppClassHelper.AppSettings(shop.Program.Folder).LogFileRetention)
        Assert.Equal({"Do you want to use the shared data found in the selected folder?"}, dialogs.Messages)
    End Sub

    <Fact>
    Public Sub QBFiles_ConnectSaveDuplicateRemove_AndTheRetentionCheck()
        Dim second = "9130350000000000"
        StandIns.QboCompany.Create(shop.Qbo.Folder, second)
        Dim ctx = New Intuit.Ipp.Core.ServiceContext(second, Intuit.Ipp.Core.IntuitServicesType.QBO, New Intuit.Ipp.Security.OAuth2RequestValidator("t"))
        ctx.IppConfiguration.BaseUrl.Qbo = shop.Qbo.Folder
        Call New Intuit.Ipp.DataService.DataService(ctx).Add(New CompanyInfo With {.CompanyName = "Alpine Store LLC", .domain = "QBO"})
        Dim fields As String() = Nothing, saved As String() = Nothing, afterRemove As String() = Nothing
        Dim dialogs = OpenSettings(Sub(settings, shown)
                                       ShowPage(settings, "QB Files")
                                       settings.btnQBOnLine.PerformClick()
                                       PumpUntil(Function() settings.txtQBCompanyName.Text <> "")
                                       fields = {settings.txtQBCompanyName.Text, settings.txtQBPathOrRealm.Text, settings.txtQBVersion.Text}
                                       settings.btnSaveQBFiles.PerformClick()
                                       saved = New AppClassHelper.AppSettings(shop.Program.Folder).QBOFileInfoList.Select(Function(f) f.QBCompanyname).ToArray()
                                       ShowPage(settings, "General")
                                       settings.txtLogRetention.Text = "abc"
                                       settings.btnSave.PerformClick()
                                       settings.txtLogRetention.Text = "30"
                                       ShowPage(settings, "QB Files")
                                       settings.btnQBOnLine.PerformClick()
                                       PumpUntil(Function() shown.MessageContaining("already been added") IsNot Nothing)
                                       settings.lbQBFiles.SelectedIndex = 0
                                       settings.btnDelete.PerformClick()
                                       afterRemove = New AppClassHelper.AppSettings(shop.Program.Folder).QBOFileInfoList.Select(Function(f) f.QBCompanyname).ToArray()
                                   End Sub)

        Assert.Equal({"Alpine Store LLC", second, "QBO"}, fields)
        Assert.Equal({"Alpine Store LLC", "Green Leaf LLC"}, saved.OrderBy(Function(n) n))
        Assert.Contains("Log Retention Days must be a positive integer.", dialogs.MessageContaining("Please correct the following validation issues:"))
        Assert.Equal({"Green Leaf LLC"}, afterRemove)
    End Sub

End Class
