' Saves and validates this settings form. SaveSettings checks the inputs, writes the shared folder
' to the user settings and reloads the application settings from that folder. It then builds a new
' settings object from the form's lists, or from the reloaded settings where a list was never
' loaded, and writes it as XML in the shared folder. Each validator takes the error text gathered
' so far and returns it with any new lines appended; an empty result means valid. Entity add and
' update validate the entity, may keep partial data, put it back into entitySettingsList and then
' run SaveSettings, so the whole file is rewritten on every entity change. The dataChanged flag
' drives the exit prompt, and the initializing flag keeps the change handlers quiet while the form
' loads.
Imports System.IO
Imports APIClientHelper
Imports APILogUpdateHelper
Imports MeadowAPIHelper
Imports QBOnlineHelper
Imports QBOnlineTreeHelper
Imports System.Security.Cryptography
Imports ACSIEncryption
Imports ApplicationUpdater
Imports Intuit.Ipp.Data
Imports Microsoft.Win32

Partial Public Class AppSettingsTree
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Closing validates only the controls the user can see and reach, as on Windows; Mono would
    ''' validate every control, hidden ones included.
    ''' </summary>
    Public Overrides Function ValidateChildren() As Boolean
        Return ValidateChildren(ValidationConstraints.Visible Or ValidationConstraints.Enabled Or ValidationConstraints.Selectable)
    End Function

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        ' dataChanged is set by the shared folder handler and cleared only after a successful
        ' write. With unsaved changes, answering No leaves the form open.
        If dataChanged Then
            If MessageBox.Show("Do you want to exit without saving?", "Data Changed", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                Close()
            End If
        Else
            Close()
        End If
    End Sub

    ''' <summary>
    ''' The label shows the active realm ID before it is cleared. Refresh repaints the label right
    ''' away rather than waiting for the message loop. Path.GetFileName returns the text after the
    ''' last path separator, or the whole ID if there is none.
    ''' </summary>
    Private Sub AppSettingsTree_FormClosed(sender As Object, e As FormClosedEventArgs)
        lblQBFileStatus.ForeColor = Color.Red
        lblQBFileStatus.Text = "Closing Connection to " + Path.GetFileName(AppMethodHelper.ActiveQBORealmID)
        lblQBFileStatus.Refresh()
        AppMethodHelper.ActiveQBORealmID = ""
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click

        SaveSettings()
    End Sub

    ''' <summary>
    ''' Shows every validation problem in one message box and saves nothing unless the error text is
    ''' empty.
    ''' </summary>
    Private Sub SaveSettings()
        Dim errorMsg As String = ""
        ' All checks run only in changemode. Otherwise only the log retention, which the save
        ' converts to a number, is checked.
        If changemode Then
            errorMsg = ValidateSettings()
        Else
            errorMsg = ValidateLogRetention(errorMsg)
        End If

        If String.IsNullOrEmpty(errorMsg) Then
            ' Starts empty and is filled either from the form's state or from the settings
            ' reloaded just below.
            Dim tmpAppSettings As New AppClassHelper.AppSettings

            ' The folder is stored and the settings are reloaded first, so the fallbacks below
            ' read whatever is already stored in the newly chosen folder.
            My.Settings.CommonDataFolder = txtSharedFolder.Text.Trim
            My.Settings.Save()
            AppMethodHelper.appFolder = My.Settings.CommonDataFolder
            AppMethodHelper.appSettings = New AppClassHelper.AppSettings(AppMethodHelper.appFolder)

            ' Nothing means the QuickBooks file list was never loaded in this session, so the
            ' stored list is kept unchanged.
            If qbFileInfoList Is Nothing Then
                tmpAppSettings.QBOFileInfoList = AppMethodHelper.appSettings.QBOFileInfoList
            Else
                Dim fileList As New List(Of AppClassHelper.QBFileInfo)
                For Each qbFileInfo In qbFileInfoList
                    ' Entries whose company name is the "<None>" placeholder are dropped before
                    ' saving.
                    If qbFileInfo.QBCompanyname <> "<None>" Then fileList.Add(qbFileInfo)
                Next
                tmpAppSettings.QBOFileInfoList = fileList
            End If

            ' The text box value is used only when the folder is unchanged or the stored retention
            ' is 0. For example, if the user moved from folder A to folder B, B stores 30 and the
            ' box says 10, then 30 is kept. CInt cannot fail here because both validation branches
            ' check the retention first.
            If AppMethodHelper.appFolder = origAppFolder Or AppMethodHelper.appSettings.LogFileRetention = 0 Then
                tmpAppSettings.LogFileRetention = CInt(txtLogRetention.Text)
            Else
                tmpAppSettings.LogFileRetention = AppMethodHelper.appSettings.LogFileRetention
            End If

            If entitySettingsList Is Nothing Then
                tmpAppSettings.MeadowEntitySettings = AppMethodHelper.appSettings.MeadowEntitySettings
            Else
                tmpAppSettings.MeadowEntitySettings = entitySettingsList
            End If

            ' The XML file is named after the product name and placed in the shared folder.
            AppMethodHelper.strXMLAppSettingsFullFileName = Path.Combine(txtSharedFolder.Text, My.Application.Info.ProductName + ".XML")

            ' If the write throws, a message is shown and dataChanged stays True, so the exit
            ' prompt still appears. appSettings then stays as loaded before the write.
            Try
                tmpAppSettings.Save(AppMethodHelper.strXMLAppSettingsFullFileName)
                AppMethodHelper.appSettings = New AppClassHelper.AppSettings(My.Settings.CommonDataFolder)
                dataChanged = False
            Catch ex As Exception
                MessageBox.Show("Error saving the updated Settings data", "Settings File Save Error", MessageBoxButtons.OK)
            End Try

            ' The lists are refreshed and the QuickBooks fields cleared whether or not the write
            ' succeeded.
            ResetQBFilesListbox()

            ClearQBInfoFields()

        Else
            ' UpdateErrorMessage has already joined the problems one per line.
            MessageBox.Show("Please correct the following validation issues:" + vbLf + vbLf + errorMsg)
        End If

    End Sub

    ''' <summary>
    ''' "SharedFolder" and the default "" run the same folder and retention checks, and "Entity"
    ''' runs only the entity checks. Any other value runs no checks and returns an empty string,
    ''' which callers treat as valid.
    ''' </summary>
    Private Function ValidateSettings(Optional validationType As String = "") As String
        Dim errorMsg As String = ""

        If validationType = "SharedFolder" Then
            errorMsg = ValidateSharedFolder(errorMsg)
            errorMsg = ValidateLogRetention(errorMsg)

        ElseIf validationType = "Entity" Then
            errorMsg = ValidateEntity(errorMsg)

        ElseIf validationType = "" Then
            errorMsg = ValidateSharedFolder(errorMsg)
            errorMsg = ValidateLogRetention(errorMsg)

        End If

        Return errorMsg
    End Function

    ''' <summary>
    ''' Joins messages with a line feed only between entries. For example, "" plus "A" gives "A",
    ''' and "A" plus "B" gives "A", a line feed, then "B".
    ''' </summary>
    Private Function UpdateErrorMessage(errorMsg As String, newError As String) As String
        If Not String.IsNullOrEmpty(errorMsg) Then
            errorMsg = errorMsg + vbLf
        End If
        errorMsg = errorMsg + newError

        Return errorMsg

    End Function

    ''' <summary>
    ''' The blank check uses the raw text but the existence check uses the trimmed text. So a folder
    ''' name of only spaces passes the first test and is then reported as invalid.
    ''' </summary>
    Private Function ValidateSharedFolder(ByVal errorMsg) As String
        ' The Shared Folder name must be entered
        If String.IsNullOrEmpty(txtSharedFolder.Text) Then
            errorMsg = UpdateErrorMessage(errorMsg, "Shared Folder cannot be blank.")
        ElseIf Not Directory.Exists(txtSharedFolder.Text.Trim) Then
            errorMsg = UpdateErrorMessage(errorMsg, "Shared Folder name is invalid.")
        End If

        Return errorMsg
    End Function

    ''' <summary>
    ''' Both error paths add to the same text, so a blank key yields one message and any other key
    ''' yields at most one connection message.
    ''' </summary>
    Private Function ValidateAPIConnection() As String
        Dim errorMsg As String = ""

        ' The Client key cannot be blank. It must be entered
        If String.IsNullOrEmpty(txtAPIClientKey.Text.Trim) Then
            errorMsg = UpdateErrorMessage(errorMsg, "Meadow Client Key is required.")
        End If

        If Not String.IsNullOrEmpty(txtAPIClientKey.Text.Trim) Then
            Try
                ' Replaces the shared MeadowAPI client before the connection is checked, so the
                ' new client stays in place even when the check fails.
                AppMethodHelper.MeadowAPI = New MeadowAPIHelper.MeadowAPI(txtAPIClientKey.Text.Trim, AppMethodHelper.isMeadowSandbox)

                Dim isConnectionValid = AppMethodHelper.MeadowAPI.isValidMeadowAPIConnection(txtMeadowID.Text.Trim)
                If Not isConnectionValid Then
                    errorMsg = UpdateErrorMessage(errorMsg, "Connection to Meadow API database failed or are invalid for Organization " + txtMeadowID.Text.Trim + ". Verify the Consumer and Client Keys.")
                End If

            Catch ex As Exception
                ' Errors thrown by building the client or by the check are reported with the
                ' exception text instead of propagating.
                errorMsg = UpdateErrorMessage(errorMsg, "Connection to Meadow API database failed. " + ex.Message)
            End Try


        End If


        Return errorMsg

    End Function

    ''' <summary>
    ''' Non-numeric or empty text, such as "abc", gets the positive-integer message. Numbers such as
    ''' "0" or "-5" get the greater-than-zero message. Only one message is added per call.
    ''' </summary>
    Private Function ValidateLogRetention(ByVal errorMsg) As String
        ' The Log Retention count must be positive integer > 0
        Dim retention As Integer
        If Integer.TryParse(txtLogRetention.Text, retention) Then
            If retention <= 0 Then
                errorMsg = UpdateErrorMessage(errorMsg, "Log Retention Days must be greater than zero.")
            End If
        Else
            errorMsg = UpdateErrorMessage(errorMsg, "Log Retention Days must be a positive integer.")
        End If

        Return errorMsg
    End Function

    ''' <summary>
    ''' Every check runs and adds its own line, so the user sees all entity problems at once rather
    ''' than the first one only.
    ''' </summary>
    Private Function ValidateEntity(ByVal errorMsg) As String


        ' The Meadow Entity Name must be entered
        If String.IsNullOrEmpty(txtEntityName.Text) Then
            errorMsg = UpdateErrorMessage(errorMsg, "Entity Name is required.")
        End If

        If String.IsNullOrEmpty(txtMeadowID.Text) Then
            errorMsg = UpdateErrorMessage(errorMsg, "Meadow ID is required.")
        End If

        If cmbEntityQBFile.SelectedIndex = 0 Then
            '"<Not Selected>"
            errorMsg = UpdateErrorMessage(errorMsg, "QuickBooks File selection is required.")
        End If

        'Need to verify to see if the name exists for a different entity in the list
        If lbEntity.SelectedIndex >= 0 Then
            Dim alreadyExists As Boolean = False

            For Each existingEntity As AppClassHelper.MeadowEntity In lbEntity.Items
                If existingEntity.EntityName.ToUpper = txtEntityName.Text.Trim.ToUpper Then
                    If existingEntity.Id Is Nothing Then
                        'If there is no entity id, then another entity is created with the same name but does not have an ID
                        'Meaning the current entity is the same as the one with the already exising name and must be a duplicare
                        If Not String.IsNullOrEmpty(lblEntityID.Text) Then
                            alreadyExists = True
                        End If

                    Else
                        ' A match that has an ID while the edited entity has none, or has a
                        ' different ID, is another entity. Guid.Parse throws if the label holds
                        ' text that is not a GUID.
                        If String.IsNullOrEmpty(lblEntityID.Text) Then
                            alreadyExists = True
                        Else
                            If existingEntity.Id <> System.Guid.Parse(lblEntityID.Text) Then
                                alreadyExists = True
                            End If
                        End If
                    End If

                End If

                ' alreadyExists is never reset inside the loop, but the loop exits as soon as it
                ' becomes True.
                If alreadyExists Then

                    errorMsg = UpdateErrorMessage(errorMsg, "Entity Name is already used.")
                    Exit For

                End If
            Next
        Else
            'New entity must have name that doesn't exist
            For Each existingEntity As AppClassHelper.MeadowEntity In lbEntity.Items

                If existingEntity.EntityName.ToUpper = txtEntityName.Text.Trim.ToUpper Then

                    errorMsg = UpdateErrorMessage(errorMsg, "Entity Name is already used.")
                    Exit For

                End If
            Next

        End If

        'Need to verify that the class tracking is enabled in QBO is a class is selected
        If (cmbQBClass.SelectedIndex > 0) Then
            If Not classTrackingEnabled Then errorMsg = UpdateErrorMessage(errorMsg, "QBO Company settings for Class Tracking must be enabled.")
        End If

        'Need to verify that the department tracking is enabled in QBO is a department is selected
        If (cmbQBDepartment.SelectedIndex > 0) Then
            If Not departmentTrackingEnabled Then errorMsg = UpdateErrorMessage(errorMsg, "QBO Company settings for Department/Location Tracking must be enabled.")
        End If

        ' Fails when nothing is selected. It also fails when index 0 is selected and either the
        ' list has more than one item or the single item is the "<Not Selected>" placeholder. For
        ' example, ["<Not Selected>", "Cust A"] at index 0 fails, while a list holding only "Cust
        ' A" passes. Items must expose FullyQualifiedName, which is read through late binding. The
        ' same rule repeats for each required selection below.
        If cmbSalesRecCustomer.SelectedIndex < 0 OrElse (cmbSalesRecCustomer.SelectedIndex = 0 And (cmbSalesRecCustomer.Items.Count > 1 Or cmbSalesRecCustomer.SelectedItem.FullyQualifiedName = "<Not Selected>")) Then
            errorMsg = UpdateErrorMessage(errorMsg, "QB Invoice Customer selection is required.")
        End If

        If cmbLoyaltyItem.SelectedIndex < 0 OrElse (cmbLoyaltyItem.SelectedIndex = 0 And (cmbLoyaltyItem.Items.Count > 1 Or cmbLoyaltyItem.SelectedItem.FullyQualifiedName = "<Not Selected>")) Then
            errorMsg = UpdateErrorMessage(errorMsg, "QB Loyalty Item selection is required.")
        End If

        If cmbFeesItem.SelectedIndex < 0 OrElse (cmbFeesItem.SelectedIndex = 0 And (cmbFeesItem.Items.Count > 1 Or cmbFeesItem.SelectedItem.FullyQualifiedName = "<Not Selected>")) Then
            errorMsg = UpdateErrorMessage(errorMsg, "QB Fees Item selection is required.")
        End If

        If cmbCreditItem.SelectedIndex < 0 OrElse (cmbCreditItem.SelectedIndex = 0 And (cmbCreditItem.Items.Count > 1 Or cmbCreditItem.SelectedItem.FullyQualifiedName = "<Not Selected>")) Then
            errorMsg = UpdateErrorMessage(errorMsg, "QB Credit Item selection is required.")
        End If

        If cmbAdjustmentItem.SelectedIndex < 0 OrElse (cmbAdjustmentItem.SelectedIndex = 0 And (cmbAdjustmentItem.Items.Count > 1 Or cmbAdjustmentItem.SelectedItem.FullyQualifiedName = "<Not Selected>")) Then
            errorMsg = UpdateErrorMessage(errorMsg, "QB Adjustment Item selection is required.")
        End If

        If cmbTotalSalesOffestItem.SelectedIndex < 0 OrElse (cmbTotalSalesOffestItem.SelectedIndex = 0 And (cmbTotalSalesOffestItem.Items.Count > 1 Or cmbTotalSalesOffestItem.SelectedItem.FullyQualifiedName = "<Not Selected>")) Then
            errorMsg = UpdateErrorMessage(errorMsg, "QB Sales Tax Offset Item selection is required.")
        End If

        ' Discount and return items are required only when their checkboxes are ticked. The
        ' short-circuit operators keep SelectedItem from being read when no item is selected.
        If cbShowDiscount.Checked AndAlso (cmbDiscountItem.SelectedIndex < 0 OrElse (cmbDiscountItem.SelectedIndex = 0 AndAlso (cmbDiscountItem.Items.Count > 1 OrElse cmbDiscountItem.SelectedItem.FullyQualifiedName = "<Not Selected>"))) Then
            errorMsg = UpdateErrorMessage(errorMsg, "QB Discount Item selection is required to show discounts.")
        End If

        If cbShowReturn.Checked AndAlso (cmbReturnItem.SelectedIndex < 0 OrElse (cmbReturnItem.SelectedIndex = 0 AndAlso (cmbReturnItem.Items.Count > 1 OrElse cmbReturnItem.SelectedItem.FullyQualifiedName = "<Not Selected>"))) Then
            errorMsg = UpdateErrorMessage(errorMsg, "QB Item selection is required to show returns.")
        End If

        ' Grouping by "Class" also needs QuickBooks Online class tracking per line, which is
        ' stricter than the general class tracking flag checked above.
        If cbBreakoutAdultMedical.Checked Then
            If cmbGroupAdultMedicalBy.SelectedIndex < 0 Then
                errorMsg = UpdateErrorMessage(errorMsg, "Adult/Medical grouping is required")
            Else
                If cmbGroupAdultMedicalBy.SelectedValue = "Class" Then
                    'Need to verify that the class tracking per line is enabled in QBO
                    If Not classTrackingByLine Then errorMsg = UpdateErrorMessage(errorMsg, "QBO Company settings for Class Tracking per row must be enabled.")
                End If

            End If
        End If

        ' The inventory asset and COGS accounts are required only when detailed sales COGS is off.
        If Not cbDetailSalesCOGS.Checked Then
            If cmbInvAssetAccount.SelectedIndex < 0 OrElse (cmbInvAssetAccount.SelectedIndex = 0 And (cmbInvAssetAccount.Items.Count > 1 Or cmbInvAssetAccount.SelectedItem.FullyQualifiedName = "<Not Selected>")) Then
                errorMsg = UpdateErrorMessage(errorMsg, "QB Inventory Asset Account selection is required.")
            End If

            If cmbCOGSAccount.SelectedIndex < 0 OrElse (cmbCOGSAccount.SelectedIndex = 0 And (cmbCOGSAccount.Items.Count > 1 Or cmbCOGSAccount.SelectedItem.FullyQualifiedName = "<Not Selected>")) Then
                errorMsg = UpdateErrorMessage(errorMsg, "QB Inventory COGS Account selection is required.")
            End If

        End If

        'Need to verify that at least Products, Payments and Taxes have been set up
        If (currentEntity.ProductXref Is Nothing OrElse currentEntity.ProductXref.Count = 0) Then
            errorMsg = UpdateErrorMessage(errorMsg, "Products must be set up.")
        End If


        If (currentEntity.PaymentItemXref Is Nothing OrElse currentEntity.PaymentItemXref.Count = 0) Then
            errorMsg = UpdateErrorMessage(errorMsg, "Payment Items must be set up.")
        End If


        If (currentEntity.TaxItemXref Is Nothing OrElse currentEntity.TaxItemXref.Count = 0) Then
            errorMsg = UpdateErrorMessage(errorMsg, "Tax Items must be set up.")
        End If

        ' Bill accounts are checked only while bill processing is on, and the cash drop clearing
        ' account only while cash drop processing is on.
        If AppMethodHelper.processingBills Then
            If cmbBillAPAccount.SelectedIndex < 0 OrElse (cmbBillAPAccount.SelectedIndex = 0 And (cmbBillAPAccount.Items.Count > 1 Or cmbBillAPAccount.SelectedItem.FullyQualifiedName = "<Not Selected>")) Then
                errorMsg = UpdateErrorMessage(errorMsg, "QB Bill A/P Account selection is required.")
            End If

            If cmbBillExciseCOGSAccount.SelectedIndex < 0 OrElse (cmbBillExciseCOGSAccount.SelectedIndex = 0 And (cmbBillExciseCOGSAccount.Items.Count > 1 Or cmbBillExciseCOGSAccount.SelectedItem.FullyQualifiedName = "<Not Selected>")) Then
                errorMsg = UpdateErrorMessage(errorMsg, "QB Bill Excise COGS Account selection is required.")
            End If

            If cmbBillShipHandleAccount.SelectedIndex < 0 OrElse (cmbBillShipHandleAccount.SelectedIndex = 0 And (cmbBillShipHandleAccount.Items.Count > 1 Or cmbBillShipHandleAccount.SelectedItem.FullyQualifiedName = "<Not Selected>")) Then
                errorMsg = UpdateErrorMessage(errorMsg, "QB Bill Ship & Handle Account selection is required.")
            End If

        End If

        If AppMethodHelper.processingCashDrop Then
            If cmbDropClearingAccount.SelectedIndex < 0 OrElse (cmbDropClearingAccount.SelectedIndex = 0 And (cmbDropClearingAccount.Items.Count > 1 Or cmbDropClearingAccount.SelectedItem.FullyQualifiedName = "<Not Selected>")) Then
                errorMsg = UpdateErrorMessage(errorMsg, "QB Asset Clearing Account selection is required.")
            End If

        End If

        Return errorMsg
    End Function

    ''' <summary>
    ''' Runs on every text change. If the typed folder already holds the product's XML settings, the
    ''' user may adopt them: Yes stores the folder and closes the form without saving its other
    ''' values. No records the folder as origAppFolder, so SaveSettings treats it as unchanged and
    ''' takes the retention from the text box.
    ''' </summary>
    Private Sub txtSharedFolder_TextChanged(sender As Object, e As EventArgs) Handles txtSharedFolder.TextChanged
        If Not initializing Then
            If File.Exists(Path.Combine(txtSharedFolder.Text, My.Application.Info.ProductName + ".XML")) Then
                If MessageBox.Show("Do you want to use the shared data found in the selected folder?", "Shared Data", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                    My.Settings.CommonDataFolder = txtSharedFolder.Text.Trim
                    My.Settings.Save()
                    Close()
                Else
                    origAppFolder = txtSharedFolder.Text.Trim
                End If
            End If
            dataChanged = True
        End If

    End Sub

    Private Sub txtEntityName_TextChanged(sender As Object, e As EventArgs) Handles txtEntityName.TextChanged

        ' The untrimmed text is tested, so a name of only spaces still enables the button.
        If String.IsNullOrEmpty(txtEntityName.Text) Then
            btnEntityAddUpdate.Enabled = False

        Else
            btnEntityAddUpdate.Enabled = True
        End If

        ' The caption set here is what btnEntityAddUpdate_Click later reads to choose between add
        ' and replace.
        If lbEntity.SelectedIndex < 0 Then
            'it is a new entity
            btnEntityAddUpdate.Text = "Add"
            btnEntityClear.Text = "Clear"
        Else
            btnEntityAddUpdate.Text = "Update"
            btnEntityClear.Text = "Reset"
        End If

        ' Edits go straight into currentEntity unless the form is still loading.
        If Not initializing Then
            currentEntity.EntityName = txtEntityName.Text.Trim
        End If

    End Sub

    ''' <summary>
    ''' When validation fails, the user may save anyway, and the entity is then marked as partial
    ''' data. Answering No keeps the errors, which are shown again below and nothing is changed.
    ''' </summary>
    Private Sub btnEntityAddUpdate_Click(sender As Object, e As EventArgs) Handles btnEntityAddUpdate.Click
        Dim errorMsg As String = ValidateSettings("Entity")

        If String.IsNullOrEmpty(errorMsg) Then
            currentEntity.PartialEntityData = False
        Else
            If MessageBox.Show("Do you want to save the changes with these validation issues:" + vbLf + vbLf + errorMsg, "Validation Issues", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                currentEntity.PartialEntityData = True
                errorMsg = ""
            End If
        End If

        If String.IsNullOrEmpty(errorMsg) Then
            ' Removes the entry at the list box position, which assumes the list box order matches
            ' entitySettingsList.
            If btnEntityAddUpdate.Text = "Update" Then
                entitySettingsList.RemoveAt(lbEntity.SelectedIndex)
            End If

            ' A new ID is given only when the entity has none or an empty one, so an updated
            ' entity keeps its ID across the remove and add.
            If currentEntity.Id Is Nothing OrElse currentEntity.Id = Guid.Empty Then
                currentEntity.Id = Guid.NewGuid
            End If

            entitySettingsList.Add(currentEntity)
            ' Sorted by name so that list positions stay in step with the rebuilt list box.
            entitySettingsList.Sort(Function(x, y) x.EntityName.CompareTo(y.EntityName))

            ' The list box is rebuilt and the edit fields reset before SaveSettings writes
            ' entitySettingsList. If the save's own validation fails, the change stays only in
            ' memory.
            ResetEntityListbox()

            ResetEntity()
            SaveSettings()
        Else
            MessageBox.Show("Please correct the following validation issues:" + vbLf + vbLf + errorMsg)
        End If

    End Sub


    ''' <summary>
    ''' The same handler serves both the "Clear" caption for a new entity and the "Reset" caption
    ''' for a selected one.
    ''' </summary>
    Private Sub btnEntityClear_Click(sender As Object, e As EventArgs) Handles btnEntityClear.Click

        ResetEntity()

    End Sub

End Class
