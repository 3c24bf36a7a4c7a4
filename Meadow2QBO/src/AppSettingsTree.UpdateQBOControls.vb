' Loads the active lists and company preferences for the QuickBooks Online company chosen in
' cmbEntityQBFile, binds them to the settings form's combo boxes and grids, and can then apply a
' saved entity's choices. Each load looks up the realm and tokens in appSettings.QBOFileInfoList,
' awaits ConnectToQBO, and queries through the shared _qBOnlineHelper and _authTicketInfo fields.
' Every load sits in its own Try, so a failed load does not stop the ones after it. The account
' and service item results are then split into filtered copies, each bound with a placeholder
' entry while the initializing flag is raised. A passed entity is applied last, after every combo
' has its data source.
Option Explicit On

Imports System.IO
Imports QBOnlineHelper
Imports AppClassHelper
Imports MeadowAPIHelper
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Data.SqlClient
Imports CommonMethod

Partial Public Class AppSettingsTree
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Async Sub cannot be awaited, so the caller gets control back at the first Await that does
    ''' not complete at once, and the rest of the method then continues on the UI thread. When
    ''' entityQuery is given it must yield exactly one entity, because each access below calls
    ''' Single on it.
    ''' </summary>
    Private Async Sub UpdateQBOControls(Optional ByVal entityQuery As IEnumerable(Of MeadowEntity) = Nothing)

        ' Paired with NormalCursor in the Finally.
        Me.WaitCursor()

        ' The buttons are disabled while lists load, which needs a client ID. They are re-enabled
        ' only by the matching check at the end of the Try, which is skipped when an exception
        ' reaches the outer Catch.
        If Not String.IsNullOrEmpty(cmbEntityQBFile.SelectedValue) AndAlso Not String.IsNullOrEmpty(qboConnection.ClientID) Then
            ' Red text marks the load as in progress.
            Me.lblQBFileStatus.ForeColor = Color.Red
            Me.lblQBFileStatus.Text = "Loading data for " + cmbEntityQBFile.SelectedItem.QBCompanyname
            ' Refresh repaints the label now, because the list queries below run synchronously on
            ' the UI thread and would otherwise hold off painting until they finish.
            Me.lblQBFileStatus.Refresh()

            Me.btnEntityDelete.Enabled = False
            Me.btnEntityAddUpdate.Enabled = False
            Me.btnEntityClear.Enabled = False

        End If

        Try
            ' With no client ID the method ends here, leaving the status label and buttons as they
            ' were, and the cursor is still restored.
            If String.IsNullOrEmpty(qboConnection.ClientID) Then
                Exit Sub
            End If

            ' These flags are reset on every call, so a company without class or department
            ' tracking does not keep the values read for the previous company.
            Me.classTrackingEnabled = False
            Me.classTrackingByTxn = False
            Me.classTrackingByLine = False
            Me.departmentTrackingEnabled = False
            Me.departmentLabel = ""
            Try
                ' Every load block below starts from a fresh ticket and resolves the realm again
                ' from the selected QuickBooks file's realm. The helper created here is reused by all of
                ' them.
                _authTicketInfo = New QBOnlineHelper.QBOnlineHelper.AuthTicketInfo
                _qBOnlineHelper = New QBOnlineHelper.QBOnlineHelper(qboConnection.ClientID, qboConnection.ClientSecret, qboConnection.RedirectURL, qboEnvironment, qboConnection.QueryBaseURL, "", "")

                Dim selectedQBFile As String = Me.cmbEntityQBFile.SelectedValue
                Dim qboFileInfoList = appSettings.QBOFileInfoList
                ' This LINQ query is deferred, so Count and each Single call run the filter over
                ' qboFileInfoList again. A realm is used only when exactly one saved file has the
                ' selected realm. Zero or duplicate realms leave realmId empty and skip the
                ' query below.
                Dim qboFileInfoRealm = (From x As QBFileInfo In qboFileInfoList Where x.QBPathOrRealm = selectedQBFile)

                If qboFileInfoRealm.Count = 1 Then
                    _authTicketInfo.realmId = qboFileInfoRealm.Single.QBPathOrRealm
                    _authTicketInfo.refreshToken = qboFileInfoRealm.Single.RefreshToken
                    _authTicketInfo.authTicket = qboFileInfoRealm.Single.AuthTicket
                    Await ConnectToQBO(qboFileInfoList, qboFileInfoRealm)
                Else
                    QBORealmID = ""
                End If


                ' This request also runs when no realm matched, with a ticket whose realmId is
                ' empty. A Nothing result is only logged and leaves class and department tracking
                ' off.
                Me.companyPreferences = _qBOnlineHelper.GetQBOCompanyPreferences(_authTicketInfo)
                If Me.companyPreferences Is Nothing Then
                    LogEntry(logFile, "QB Company Preferences not found. Class Tracking and Discounts will not be enabled.", False)
                End If

                If (Not Me.companyPreferences Is Nothing) AndAlso (Not Me.companyPreferences.AccountingInfoPrefs Is Nothing) Then
                    Try
                        ' Per-transaction tracking is tested first, so when both preferences are
                        ' on, only classTrackingByTxn is set. Each Specified flag must be true
                        ' because the boolean beside it means nothing when the preference was
                        ' absent. And evaluates both operands.
                        If Me.companyPreferences.AccountingInfoPrefs.ClassTrackingPerTxnSpecified And Me.companyPreferences.AccountingInfoPrefs.ClassTrackingPerTxn Then
                            Me.classTrackingEnabled = True
                            Me.classTrackingByTxn = True
                        ElseIf Me.companyPreferences.AccountingInfoPrefs.ClassTrackingPerTxnLineSpecified And Me.companyPreferences.AccountingInfoPrefs.ClassTrackingPerTxnLine Then
                            Me.classTrackingEnabled = True
                            Me.classTrackingByLine = True
                        End If

                        ' departmentLabel takes the company's own term for departments, which
                        ' later becomes part of lblQBDepartment's text.
                        If Me.companyPreferences.AccountingInfoPrefs.TrackDepartmentsSpecified And Me.companyPreferences.AccountingInfoPrefs.TrackDepartments Then
                            Me.departmentTrackingEnabled = True
                            Me.departmentLabel = Me.companyPreferences.AccountingInfoPrefs.DepartmentTerminology
                        End If

                    Catch ex As Exception
                        ' An error while reading the preferences object gets its own message, and
                        ' the list loads below still run.
                        MessageBox.Show("There was an error accessing QuickBooks Online Company Preferences" + vbLf + vbLf + ex.Message, "Company Preferences", MessageBoxButtons.OK)
                    End Try
                End If
            Catch ex As Exception
                ' Catches failures from creating the helper, connecting or fetching preferences.
                ' The message adds the inner exception's text when there is one, and loading
                ' continues afterwards.
                Dim preferencesErrorMessage As String = "There was an error accessing QuickBooks Online Preferences" + vbLf + vbLf + "Message: " + ex.Message
                If ex.InnerException IsNot Nothing Then
                    preferencesErrorMessage = preferencesErrorMessage + vbLf + vbLf + "Inner Exception: " + ex.InnerException.Message
                End If
                MessageBox.Show(preferencesErrorMessage, "Preferences", MessageBoxButtons.OK)
            End Try

            Try
                _authTicketInfo = New QBOnlineHelper.QBOnlineHelper.AuthTicketInfo

                Dim selectedQBFile As String = Me.cmbEntityQBFile.SelectedValue
                Dim qboFileInfoList = appSettings.QBOFileInfoList
                Dim qboFileInfoRealm = (From x As QBFileInfo In qboFileInfoList Where x.QBPathOrRealm = selectedQBFile)

                If qboFileInfoRealm.Count = 1 Then
                    _authTicketInfo.realmId = qboFileInfoRealm.Single.QBPathOrRealm
                    _authTicketInfo.refreshToken = qboFileInfoRealm.Single.RefreshToken
                    _authTicketInfo.authTicket = qboFileInfoRealm.Single.AuthTicket
                    Await ConnectToQBO(qboFileInfoList, qboFileInfoRealm)
                Else
                    QBORealmID = ""
                End If

                ' When no realm was resolved the query is skipped, and qbClassList keeps whatever
                ' it held before this call.
                If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then

                    Dim classListQuery = "SELECT * FROM Class WHERE Active = true"

                    ' GetList runs synchronously. The placeholder step below reads qbClassList
                    ' whether or not this block succeeded.
                    Me.qbClassList = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.Class)(classListQuery, _authTicketInfo, "Class")
                End If

            Catch ex As Exception
                MessageBox.Show("There was an error accessing QuickBooks Online " + vbLf + vbLf + ex.Message, "File Selection", MessageBoxButtons.OK)
            End Try
            ' Placeholder rule: two or more classes are sorted by full name and get '<Not
            ' Selected>' with an empty Id first, no classes give a single '<Not Available>' entry,
            ' and exactly one class gets no placeholder, so index 0 selects it. Example: classes B
            ' and A become '<Not Selected>', A, B.
            If Me.qbClassList.Count > 1 Then
                Me.qbClassList.Sort(Function(x, y) x.FullyQualifiedName.CompareTo(y.FullyQualifiedName))
                Dim newClass As New Intuit.Ipp.Data.Class
                newClass.Id = ""
                newClass.FullyQualifiedName = "<Not Selected>"
                ' Inserting after the sort keeps the placeholder at index 0, whatever its text
                ' would sort to.
                Me.qbClassList.Insert(0, newClass)
            ElseIf Me.qbClassList.Count = 0 Then
                Dim newClass As New Intuit.Ipp.Data.Class
                newClass.Id = ""
                newClass.FullyQualifiedName = "<Not Available>"
                Me.qbClassList.Insert(0, newClass)

            End If

            ' initializing is raised while the combo is rebound, so the selection changes raised
            ' by DataSource and SelectedIndex can be told apart from the user's.
            Me.initializing = True

            ' Clearing DataSource first forces a full rebind. Assigning the same list object again
            ' would leave the shown items unchanged.
            Me.cmbQBClass.DataSource = Nothing
            Me.cmbQBClass.DataSource = Me.qbClassList
            Me.cmbQBClass.DisplayMember = "FullyQualifiedName"
            Me.cmbQBClass.ValueMember = "Id"
            ' Index 0 is the placeholder, or the only entry when the list has one item.
            Me.cmbQBClass.SelectedIndex = 0

            Me.initializing = False

            ' The department combo is shown only when the company tracks departments, and its
            ' label uses the term read from preferences.
            If Me.departmentTrackingEnabled = True Then
                Me.lblQBDepartment.Text = "QB " & Me.departmentLabel

                Me.lblQBDepartment.Visible = True
                Me.cmbQBDepartment.Visible = True
            Else
                Me.lblQBDepartment.Visible = False
                Me.cmbQBDepartment.Visible = False
            End If

            Try
                _authTicketInfo = New QBOnlineHelper.QBOnlineHelper.AuthTicketInfo

                Dim selectedQBFile As String = Me.cmbEntityQBFile.SelectedValue
                Dim qboFileInfoList = appSettings.QBOFileInfoList
                Dim qboFileInfoRealm = (From x As QBFileInfo In qboFileInfoList Where x.QBPathOrRealm = selectedQBFile)

                If qboFileInfoRealm.Count = 1 Then
                    _authTicketInfo.realmId = qboFileInfoRealm.Single.QBPathOrRealm
                    _authTicketInfo.refreshToken = qboFileInfoRealm.Single.RefreshToken
                    _authTicketInfo.authTicket = qboFileInfoRealm.Single.AuthTicket
                    Await ConnectToQBO(qboFileInfoList, qboFileInfoRealm)
                Else
                    QBORealmID = ""
                End If

                If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then

                    Dim departmentListQuery = "SELECT * FROM Department WHERE Active = true"

                    Me.qbDepartmentList = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.Department)(departmentListQuery, _authTicketInfo, "Department")
                End If

            Catch ex As Exception
                MessageBox.Show("There was an error accessing QuickBooks Online " + vbLf + vbLf + ex.Message, "File Selection", MessageBoxButtons.OK)
            End Try
            ' Departments follow the class rule: several are sorted with '<Not Selected>' first,
            ' none gives '<Not Available>', and a single one stays alone.
            If Me.qbDepartmentList.Count > 1 Then
                Me.qbDepartmentList.Sort(Function(x, y) x.FullyQualifiedName.CompareTo(y.FullyQualifiedName))
                Dim newDepartment As New Intuit.Ipp.Data.Department
                newDepartment.Id = ""
                newDepartment.FullyQualifiedName = "<Not Selected>"
                Me.qbDepartmentList.Insert(0, newDepartment)
            ElseIf Me.qbDepartmentList.Count = 0 Then
                Dim newDepartment As New Intuit.Ipp.Data.Department
                newDepartment.Id = ""
                newDepartment.FullyQualifiedName = "<Not Available>"
                Me.qbDepartmentList.Insert(0, newDepartment)
            End If

            Me.initializing = True

            Me.cmbQBDepartment.DataSource = Nothing
            Me.cmbQBDepartment.DataSource = Me.qbDepartmentList
            Me.cmbQBDepartment.DisplayMember = "FullyQualifiedName"
            Me.cmbQBDepartment.ValueMember = "Id"
            Me.cmbQBDepartment.SelectedIndex = 0

            Me.initializing = False

            Try
                _authTicketInfo = New QBOnlineHelper.QBOnlineHelper.AuthTicketInfo

                Dim selectedQBFile As String = Me.cmbEntityQBFile.SelectedValue
                Dim qboFileInfoList = appSettings.QBOFileInfoList
                Dim qboFileInfoRealm = (From x As QBFileInfo In qboFileInfoList Where x.QBPathOrRealm = selectedQBFile)

                If qboFileInfoRealm.Count = 1 Then
                    _authTicketInfo.realmId = qboFileInfoRealm.Single.QBPathOrRealm
                    _authTicketInfo.refreshToken = qboFileInfoRealm.Single.RefreshToken
                    _authTicketInfo.authTicket = qboFileInfoRealm.Single.AuthTicket
                    Await ConnectToQBO(qboFileInfoList, qboFileInfoRealm)
                Else
                    QBORealmID = ""
                End If

                If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then

                    Dim customerListQuery = "SELECT * FROM Customer WHERE Active = true"

                    Me.qbCustomerList = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.Customer)(customerListQuery, _authTicketInfo, "Customer")
                End If

            Catch ex As Exception
                MessageBox.Show("There was an error accessing QuickBooks Online " + vbLf + vbLf + ex.Message, "File Selection", MessageBoxButtons.OK)
            End Try
            ' Unlike classes and departments, an empty customer list also gets '<Not Selected>',
            ' because the test is Count <> 1. Only a single customer is left without a
            ' placeholder.
            If Me.qbCustomerList.Count <> 1 Then
                Me.qbCustomerList.Sort(Function(x, y) x.FullyQualifiedName.CompareTo(y.FullyQualifiedName))
                Dim newCustomer As New Intuit.Ipp.Data.Customer
                newCustomer.Id = ""
                newCustomer.FullyQualifiedName = "<Not Selected>"
                Me.qbCustomerList.Insert(0, newCustomer)

            End If

            Me.initializing = True

            Me.cmbSalesRecCustomer.DataSource = Nothing
            Me.cmbSalesRecCustomer.DataSource = Me.qbCustomerList
            Me.cmbSalesRecCustomer.DisplayMember = "FullyQualifiedName"
            Me.cmbSalesRecCustomer.ValueMember = "Id"
            Me.cmbSalesRecCustomer.SelectedIndex = 0

            Me.initializing = False
            Try
                _authTicketInfo = New QBOnlineHelper.QBOnlineHelper.AuthTicketInfo

                Dim selectedQBFile As String = Me.cmbEntityQBFile.SelectedValue
                Dim qboFileInfoList = appSettings.QBOFileInfoList
                Dim qboFileInfoRealm = (From x As QBFileInfo In qboFileInfoList Where x.QBPathOrRealm = selectedQBFile)

                If qboFileInfoRealm.Count = 1 Then
                    _authTicketInfo.realmId = qboFileInfoRealm.Single.QBPathOrRealm
                    _authTicketInfo.refreshToken = qboFileInfoRealm.Single.RefreshToken
                    _authTicketInfo.authTicket = qboFileInfoRealm.Single.AuthTicket
                    Await ConnectToQBO(qboFileInfoList, qboFileInfoRealm)
                Else
                    QBORealmID = ""
                End If
                If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then

                    Dim serviceitemListQuery = "SELECT * FROM Item WHERE Type = 'Service' AND Active = true"

                    ' There is no fallback here. After a failure qbAllServiceItemList keeps its
                    ' earlier value, and every item list below is built from it.
                    Me.qbAllServiceItemList = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.Item)(serviceitemListQuery, _authTicketInfo, "Item")
                End If

            Catch ex As Exception
                MessageBox.Show("There was an error accessing QuickBooks Online " + vbLf + vbLf + ex.Message, "File Selection", MessageBoxButtons.OK)
            End Try

            Try
                _authTicketInfo = New QBOnlineHelper.QBOnlineHelper.AuthTicketInfo

                Dim selectedQBFile As String = Me.cmbEntityQBFile.SelectedValue
                Dim qboFileInfoList = appSettings.QBOFileInfoList
                Dim qboFileInfoRealm = (From x As QBFileInfo In qboFileInfoList Where x.QBPathOrRealm = selectedQBFile)

                If qboFileInfoRealm.Count = 1 Then
                    _authTicketInfo.realmId = qboFileInfoRealm.Single.QBPathOrRealm
                    _authTicketInfo.refreshToken = qboFileInfoRealm.Single.RefreshToken
                    _authTicketInfo.authTicket = qboFileInfoRealm.Single.AuthTicket
                    Await ConnectToQBO(qboFileInfoList, qboFileInfoRealm)
                Else
                    QBORealmID = ""
                End If

                If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then

                    Dim accountListQuery = "SELECT * FROM Account WHERE Active = true"

                    Me.qbAllAccountList = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.Account)(accountListQuery, _authTicketInfo, "Account")

                End If

            Catch ex As Exception
                MessageBox.Show("There was an error accessing QuickBooks Online " + vbLf + vbLf + ex.Message, "File Selection", MessageBoxButtons.OK)
                ' On failure the account list becomes empty, so every account filter further down
                ' runs over an empty list.
                Me.qbAllAccountList = New List(Of Intuit.Ipp.Data.Account)
            End Try

            Try
                _authTicketInfo = New QBOnlineHelper.QBOnlineHelper.AuthTicketInfo

                Dim selectedQBFile As String = Me.cmbEntityQBFile.SelectedValue
                Dim qboFileInfoList = appSettings.QBOFileInfoList
                Dim qboFileInfoRealm = (From x As QBFileInfo In qboFileInfoList Where x.QBPathOrRealm = selectedQBFile)

                If qboFileInfoRealm.Count = 1 Then
                    _authTicketInfo.realmId = qboFileInfoRealm.Single.QBPathOrRealm
                    _authTicketInfo.refreshToken = qboFileInfoRealm.Single.RefreshToken
                    _authTicketInfo.authTicket = qboFileInfoRealm.Single.AuthTicket
                    Await ConnectToQBO(qboFileInfoList, qboFileInfoRealm)
                Else
                    QBORealmID = ""
                End If

                If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then

                    Dim paymentMethodListQuery = "SELECT * FROM PaymentMethod WHERE Active = true"

                    Me.qbPaymentMethodList = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.PaymentMethod)(paymentMethodListQuery, _authTicketInfo, "")
                End If

            Catch ex As Exception
                MessageBox.Show("There was an error accessing QuickBooks Online " + vbLf + vbLf + ex.Message, "File Selection", MessageBoxButtons.OK)
                Me.qbPaymentMethodList = New List(Of Intuit.Ipp.Data.PaymentMethod)
            End Try

            Try
                _authTicketInfo = New QBOnlineHelper.QBOnlineHelper.AuthTicketInfo

                Dim selectedQBFile As String = Me.cmbEntityQBFile.SelectedValue
                Dim qboFileInfoList = appSettings.QBOFileInfoList
                Dim qboFileInfoRealm = (From x As QBFileInfo In qboFileInfoList Where x.QBPathOrRealm = selectedQBFile)

                If qboFileInfoRealm.Count = 1 Then
                    _authTicketInfo.realmId = qboFileInfoRealm.Single.QBPathOrRealm
                    _authTicketInfo.refreshToken = qboFileInfoRealm.Single.RefreshToken
                    _authTicketInfo.authTicket = qboFileInfoRealm.Single.AuthTicket
                    Await ConnectToQBO(qboFileInfoList, qboFileInfoRealm)
                Else
                    QBORealmID = ""
                End If

                If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then

                    Dim vendorListQuery = "SELECT * FROM Vendor WHERE Active = true"

                    Me.qbVendorList = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.Vendor)(vendorListQuery, _authTicketInfo, "Vendor")
                End If

            Catch ex As Exception
                MessageBox.Show("There was an error accessing QuickBooks Online " + vbLf + vbLf + ex.Message, "File Selection", MessageBoxButtons.OK)
                ' An empty vendor list after a failure makes every saved vendor mapping below
                ' resolve to a blank QuickBooks cell.
                Me.qbVendorList = New List(Of Intuit.Ipp.Data.Vendor)
            End Try

            ' Deposit accounts are bank and other current asset accounts. This list gets no
            ' placeholder and is not bound to a control here.
            Me.qbDepositAccountList = New List(Of Intuit.Ipp.Data.Account)
            For Each item In (From x As Intuit.Ipp.Data.Account In Me.qbAllAccountList Where (x.AccountType = Intuit.Ipp.Data.AccountTypeEnum.OtherCurrentAsset Or _
                                                                                            x.AccountType = Intuit.Ipp.Data.AccountTypeEnum.Bank))
                Me.qbDepositAccountList.Add(item)
            Next

            ' These three lists are filled only when missing or empty. A list that is already
            ' filled keeps its items across calls, even after another QuickBooks file is picked.
            If Me.qbCMPaymentItemList Is Nothing OrElse Me.qbCMPaymentItemList.Count = 0 Then
                Me.qbCMPaymentItemList = New List(Of Intuit.Ipp.Data.Item)

                For Each item In Me.qbAllServiceItemList
                    Me.qbCMPaymentItemList.Add(item)
                Next
            End If

            If Me.qbCMPaymentOffsetItemList Is Nothing OrElse Me.qbCMPaymentOffsetItemList.Count = 0 Then
                Me.qbCMPaymentOffsetItemList = New List(Of Intuit.Ipp.Data.Item)

                For Each item In Me.qbAllServiceItemList
                    Me.qbCMPaymentOffsetItemList.Add(item)
                Next
            End If

            If Me.qbSalesTaxItemList Is Nothing OrElse Me.qbSalesTaxItemList.Count = 0 Then
                Me.qbSalesTaxItemList = New List(Of Intuit.Ipp.Data.Item)

                For Each item In Me.qbAllServiceItemList
                    Me.qbSalesTaxItemList.Add(item)
                Next
            End If

            'Assign Loyalty and create Item List
            Me.qbLoyaltyItemList = New List(Of Intuit.Ipp.Data.Item)
            ' Each item combo gets its own copy of the service items. The placeholder inserted
            ' into one must not appear in the others or in qbAllServiceItemList, and combos bound
            ' to the same list on a form would share one current position.
            For Each item In (From x As Intuit.Ipp.Data.Item In Me.qbAllServiceItemList Where x.Type = Intuit.Ipp.Data.ItemTypeEnum.Service)
                Me.qbLoyaltyItemList.Add(item)
            Next

            ' The empty Then branch leaves a single item without a placeholder. Zero or several
            ' items are sorted and get '<Not Selected>' at index 0, so with 0 items the combo
            ' holds only the placeholder.
            If Me.qbLoyaltyItemList.Count = 1 Then
            Else
                Me.qbLoyaltyItemList.Sort(Function(x, y) x.FullyQualifiedName.CompareTo(y.FullyQualifiedName))
                Dim newItem As New Intuit.Ipp.Data.Item
                newItem.Id = ""
                newItem.FullyQualifiedName = "<Not Selected>"
                Me.qbLoyaltyItemList.Insert(0, newItem)
            End If

            Me.initializing = True
            Me.cmbLoyaltyItem.DataSource = Nothing
            Me.cmbLoyaltyItem.DataSource = Me.qbLoyaltyItemList
            Me.cmbLoyaltyItem.DisplayMember = "FullyQualifiedName"
            Me.cmbLoyaltyItem.ValueMember = "Id"
            Me.cmbLoyaltyItem.SelectedIndex = 0

            Me.initializing = False


            Me.qbFeesItemList = New List(Of Intuit.Ipp.Data.Item)
            For Each item In (From x As Intuit.Ipp.Data.Item In Me.qbAllServiceItemList Where x.Type = Intuit.Ipp.Data.ItemTypeEnum.Service)
                Me.qbFeesItemList.Add(item)
            Next

            If Me.qbFeesItemList.Count = 1 Then
            Else
                Me.qbFeesItemList.Sort(Function(x, y) x.FullyQualifiedName.CompareTo(y.FullyQualifiedName))
                Dim newItem As New Intuit.Ipp.Data.Item
                newItem.Id = ""
                newItem.FullyQualifiedName = "<Not Selected>"
                Me.qbFeesItemList.Insert(0, newItem)
            End If

            Me.initializing = True
            Me.cmbFeesItem.DataSource = Nothing
            Me.cmbFeesItem.DataSource = Me.qbFeesItemList
            Me.cmbFeesItem.DisplayMember = "FullyQualifiedName"
            Me.cmbFeesItem.ValueMember = "Id"
            Me.cmbFeesItem.SelectedIndex = 0

            Me.initializing = False

            Me.qbCreditItemList = New List(Of Intuit.Ipp.Data.Item)
            For Each item In (From x As Intuit.Ipp.Data.Item In Me.qbAllServiceItemList Where x.Type = Intuit.Ipp.Data.ItemTypeEnum.Service)
                Me.qbCreditItemList.Add(item)
            Next

            If Me.qbCreditItemList.Count = 1 Then
            Else
                Me.qbCreditItemList.Sort(Function(x, y) x.FullyQualifiedName.CompareTo(y.FullyQualifiedName))
                Dim newItem As New Intuit.Ipp.Data.Item
                newItem.Id = ""
                newItem.FullyQualifiedName = "<Not Selected>"
                Me.qbCreditItemList.Insert(0, newItem)
            End If

            Me.initializing = True
            Me.cmbCreditItem.DataSource = Nothing
            Me.cmbCreditItem.DataSource = Me.qbCreditItemList
            Me.cmbCreditItem.DisplayMember = "FullyQualifiedName"
            Me.cmbCreditItem.ValueMember = "Id"
            Me.cmbCreditItem.SelectedIndex = 0

            Me.initializing = False

            Me.qbAdjustmentItemList = New List(Of Intuit.Ipp.Data.Item)
            For Each item In (From x As Intuit.Ipp.Data.Item In Me.qbAllServiceItemList Where x.Type = Intuit.Ipp.Data.ItemTypeEnum.Service)
                Me.qbAdjustmentItemList.Add(item)
            Next

            If Me.qbAdjustmentItemList.Count = 1 Then
            Else
                Me.qbAdjustmentItemList.Sort(Function(x, y) x.FullyQualifiedName.CompareTo(y.FullyQualifiedName))
                Dim newItem As New Intuit.Ipp.Data.Item
                newItem.Id = ""
                newItem.FullyQualifiedName = "<Not Selected>"
                Me.qbAdjustmentItemList.Insert(0, newItem)
            End If

            Me.initializing = True
            Me.cmbAdjustmentItem.DataSource = Nothing
            Me.cmbAdjustmentItem.DataSource = Me.qbAdjustmentItemList
            Me.cmbAdjustmentItem.DisplayMember = "FullyQualifiedName"
            Me.cmbAdjustmentItem.ValueMember = "Id"
            Me.cmbAdjustmentItem.SelectedIndex = 0

            Me.initializing = False
            Me.qbTotalSalesOffsetItemList = New List(Of Intuit.Ipp.Data.Item)
            For Each item In (From x As Intuit.Ipp.Data.Item In Me.qbAllServiceItemList Where x.Type = Intuit.Ipp.Data.ItemTypeEnum.Service)
                Me.qbTotalSalesOffsetItemList.Add(item)
            Next

            If Me.qbTotalSalesOffsetItemList.Count = 1 Then
            Else
                Me.qbTotalSalesOffsetItemList.Sort(Function(x, y) x.FullyQualifiedName.CompareTo(y.FullyQualifiedName))
                Dim newItem As New Intuit.Ipp.Data.Item
                newItem.Id = ""
                newItem.FullyQualifiedName = "<Not Selected>"
                Me.qbTotalSalesOffsetItemList.Insert(0, newItem)
            End If

            Me.initializing = True
            Me.cmbTotalSalesOffestItem.DataSource = Nothing
            Me.cmbTotalSalesOffestItem.DataSource = Me.qbTotalSalesOffsetItemList
            Me.cmbTotalSalesOffestItem.DisplayMember = "FullyQualifiedName"
            Me.cmbTotalSalesOffestItem.ValueMember = "Id"
            Me.cmbTotalSalesOffestItem.SelectedIndex = 0

            Me.initializing = False

            Me.qbDiscountItemList = New List(Of Intuit.Ipp.Data.Item)
            For Each item In (From x As Intuit.Ipp.Data.Item In Me.qbAllServiceItemList Where x.Type = Intuit.Ipp.Data.ItemTypeEnum.Service)
                Me.qbDiscountItemList.Add(item)
            Next

            If Me.qbDiscountItemList.Count = 1 Then
            Else
                ' A company without such items turns the option off.
                If Me.cbShowDiscount.Checked And Me.qbDiscountItemList.Count = 0 Then
                    Me.cbShowDiscount.Checked = False
                    Me.lblDiscountItem.Visible = Me.cbShowDiscount.Checked
                    Me.cmbDiscountItem.Visible = Me.cbShowDiscount.Checked
                End If
                ' The zero test above has to run before the placeholder is inserted, because after
                ' the insert Count is never 0.
                Me.qbDiscountItemList.Sort(Function(x, y) x.FullyQualifiedName.CompareTo(y.FullyQualifiedName))
                Dim newItem As New Intuit.Ipp.Data.Item
                newItem.Id = ""
                newItem.FullyQualifiedName = "<Not Selected>"
                Me.qbDiscountItemList.Insert(0, newItem)
            End If

            Me.initializing = True
            Me.cmbDiscountItem.DataSource = Nothing
            Me.cmbDiscountItem.DataSource = Me.qbDiscountItemList
            Me.cmbDiscountItem.DisplayMember = "FullyQualifiedName"
            Me.cmbDiscountItem.ValueMember = "Id"
            Me.cmbDiscountItem.SelectedIndex = 0

            Me.initializing = False

            Me.qbReturnItemList = New List(Of Intuit.Ipp.Data.Item)
            For Each item In (From x As Intuit.Ipp.Data.Item In Me.qbAllServiceItemList Where x.Type = Intuit.Ipp.Data.ItemTypeEnum.Service)
                Me.qbReturnItemList.Add(item)
            Next

            If Me.qbReturnItemList.Count = 1 Then
            Else
                ' A company without such items turns the option off.
                If Me.cbShowReturn.Checked And Me.qbReturnItemList.Count = 0 Then
                    Me.cbShowReturn.Checked = False
                    Me.lblReturnItem.Visible = Me.cbShowReturn.Checked
                    Me.cmbReturnItem.Visible = Me.cbShowReturn.Checked
                End If
                Me.qbReturnItemList.Sort(Function(x, y) x.FullyQualifiedName.CompareTo(y.FullyQualifiedName))
                Dim newItem As New Intuit.Ipp.Data.Item
                newItem.Id = ""
                newItem.FullyQualifiedName = "<Not Selected>"
                Me.qbReturnItemList.Insert(0, newItem)
            End If

            Me.initializing = True
            Me.cmbReturnItem.DataSource = Nothing
            Me.cmbReturnItem.DataSource = Me.qbReturnItemList
            Me.cmbReturnItem.DisplayMember = "FullyQualifiedName"
            Me.cmbReturnItem.ValueMember = "Id"
            Me.cmbReturnItem.SelectedIndex = 0

            Me.initializing = False

            Me.initializing = True
            Me.cmbGroupAdultMedicalBy.DataSource = Nothing
            Me.cmbGroupAdultMedicalBy.DataSource = MeadowAdultMedicalGroupByList
            ' -1 leaves no grouping chosen. A saved grouping is applied only when an entity is
            ' passed and its breakout flag is set.
            Me.cmbGroupAdultMedicalBy.SelectedIndex = -1

            Me.initializing = False

            Me.initializing = True

            Me.initializing = False

            ' This only shows the grouping controls. When the box is unchecked, their visibility
            ' is left as it was.
            If Me.cbBreakoutAdultMedical.Checked Then
                Me.lblMedicalGroupBy.Visible = Me.cbBreakoutAdultMedical.Checked
                Me.cmbGroupAdultMedicalBy.Visible = Me.cbBreakoutAdultMedical.Checked
            End If

            Me.qbBillAPAccountList = New List(Of Intuit.Ipp.Data.Account)
            ' Only accounts payable accounts are listed. A company with exactly one gets it
            ' preselected, with no placeholder.
            For Each item In (From x As Intuit.Ipp.Data.Account In Me.qbAllAccountList Where x.AccountType = Intuit.Ipp.Data.AccountTypeEnum.AccountsPayable)
                Me.qbBillAPAccountList.Add(item)
            Next


            If Me.qbBillAPAccountList.Count = 1 Then
            Else
                Me.qbBillAPAccountList.Sort(Function(x, y) x.FullyQualifiedName.CompareTo(y.FullyQualifiedName))
                Dim newItem As New Intuit.Ipp.Data.Account
                newItem.Id = ""
                newItem.FullyQualifiedName = "<Not Selected>"
                Me.qbBillAPAccountList.Insert(0, newItem)
            End If

            Me.initializing = True
            Me.cmbBillAPAccount.DataSource = Nothing
            Me.cmbBillAPAccount.DataSource = Me.qbBillAPAccountList
            Me.cmbBillAPAccount.DisplayMember = "FullyQualifiedName"
            Me.cmbBillAPAccount.ValueMember = "Id"
            Me.cmbBillAPAccount.SelectedIndex = 0

            Me.initializing = False


            Me.qbBillExciseCOGSAccountList = New List(Of Intuit.Ipp.Data.Account)
            ' Excise choices can be cost of goods sold or other current liability accounts.
            For Each item In (From x As Intuit.Ipp.Data.Account In Me.qbAllAccountList Where (x.AccountType = Intuit.Ipp.Data.AccountTypeEnum.CostofGoodsSold Or _
                x.AccountType = Intuit.Ipp.Data.AccountTypeEnum.OtherCurrentLiability))
                Me.qbBillExciseCOGSAccountList.Add(item)
            Next

            If Me.qbBillExciseCOGSAccountList.Count = 1 Then
            Else
                Me.qbBillExciseCOGSAccountList.Sort(Function(x, y) x.FullyQualifiedName.CompareTo(y.FullyQualifiedName))
                Dim newItem As New Intuit.Ipp.Data.Account
                newItem.Id = ""
                newItem.FullyQualifiedName = "<Not Selected>"
                Me.qbBillExciseCOGSAccountList.Insert(0, newItem)
            End If

            Me.initializing = True
            Me.cmbBillExciseCOGSAccount.DataSource = Nothing
            Me.cmbBillExciseCOGSAccount.DataSource = Me.qbBillExciseCOGSAccountList
            Me.cmbBillExciseCOGSAccount.DisplayMember = "FullyQualifiedName"
            Me.cmbBillExciseCOGSAccount.ValueMember = "Id"
            Me.cmbBillExciseCOGSAccount.SelectedIndex = 0

            Me.initializing = False

            Me.qbBillShipHandleAccountList = New List(Of Intuit.Ipp.Data.Account)
            ' Shipping and handling choices come from expense and other expense accounts.
            For Each item In (From x As Intuit.Ipp.Data.Account In Me.qbAllAccountList Where (x.AccountType = Intuit.Ipp.Data.AccountTypeEnum.Expense Or _
                                                                                            x.AccountType = Intuit.Ipp.Data.AccountTypeEnum.OtherExpense))
                Me.qbBillShipHandleAccountList.Add(item)
            Next

            If Me.qbBillShipHandleAccountList.Count = 1 Then
            Else
                Me.qbBillShipHandleAccountList.Sort(Function(x, y) x.FullyQualifiedName.CompareTo(y.FullyQualifiedName))
                Dim newItem As New Intuit.Ipp.Data.Account
                newItem.Id = ""
                newItem.FullyQualifiedName = "<Not Selected>"
                Me.qbBillShipHandleAccountList.Insert(0, newItem)
            End If

            Me.initializing = True
            Me.cmbBillShipHandleAccount.DataSource = Nothing
            Me.cmbBillShipHandleAccount.DataSource = Me.qbBillShipHandleAccountList
            Me.cmbBillShipHandleAccount.DisplayMember = "FullyQualifiedName"
            Me.cmbBillShipHandleAccount.ValueMember = "Id"
            Me.cmbBillShipHandleAccount.SelectedIndex = 0

            Me.initializing = False

            ' The vendor grid is unbound and set up again before saved vendor mappings are added
            ' to it as rows further down.
            Me.dgvVendorXref.DataSource = Nothing
            Me.SetupVendorXrefGrid()

            ' The cash drop controls are rebuilt only when processingCashDrop is set. Otherwise
            ' the drop clearing combo keeps its earlier data source, but a saved clearing account
            ' is still applied to it below.
            If processingCashDrop Then
                Me.qbDropClearingAccountList = New List(Of Intuit.Ipp.Data.Account)
                ' Drop clearing accounts can be other expense, cost of goods sold or other current
                ' asset accounts.
                For Each item In (From x As Intuit.Ipp.Data.Account In Me.qbAllAccountList Where (x.AccountType = Intuit.Ipp.Data.AccountTypeEnum.OtherExpense Or _
                                                                                                x.AccountType = Intuit.Ipp.Data.AccountTypeEnum.CostofGoodsSold Or _
                                                                                               x.AccountType = Intuit.Ipp.Data.AccountTypeEnum.OtherCurrentAsset))
                    Me.qbDropClearingAccountList.Add(item)
                Next

                If Me.qbDropClearingAccountList.Count = 1 Then
                Else
                    Me.qbDropClearingAccountList.Sort(Function(x, y) x.FullyQualifiedName.CompareTo(y.FullyQualifiedName))
                    Dim newItem As New Intuit.Ipp.Data.Account
                    newItem.Id = ""
                    newItem.FullyQualifiedName = "<Not Selected>"
                    Me.qbDropClearingAccountList.Insert(0, newItem)
                End If

                Me.initializing = True
                Me.cmbDropClearingAccount.DataSource = Nothing
                Me.cmbDropClearingAccount.DataSource = Me.qbDropClearingAccountList
                Me.cmbDropClearingAccount.DisplayMember = "FullyQualifiedName"
                Me.cmbDropClearingAccount.ValueMember = "Id"
                Me.cmbDropClearingAccount.SelectedIndex = 0

                Me.initializing = False


                Me.qbCashDropAccountList = Nothing
                ' Clearing the columns here means the Count check below always passes, so
                ' SetupQBOCashDropXrefGrid rebuilds the grid from the new qbCashDropAccountList.
                Me.dgvDropXref.Columns.Clear()
                Me.dgvDropXref.DataSource = Nothing

                Me.qbCashDropAccountList = New List(Of Intuit.Ipp.Data.Account)
                For Each item In (From x As Intuit.Ipp.Data.Account In Me.qbAllAccountList Where (x.AccountType = Intuit.Ipp.Data.AccountTypeEnum.OtherCurrentAsset Or _
                                                                                                  x.AccountType = Intuit.Ipp.Data.AccountTypeEnum.Bank))
                    Me.qbCashDropAccountList.Add(item)
                Next

                If Me.dgvDropXref.Columns.Count < 1 Then
                    Me.SetupQBOCashDropXrefGrid()
                End If
            End If

            Try
                ' This block does not start from a new ticket. It passes the ticket left by the
                ' vendor load to getAuthTicketInfo and uses the awaited result for the
                ' non-inventory item query.
                _authTicketInfo = Await _qBOnlineHelper.getAuthTicketInfo(_authTicketInfo)

                If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then

                    Dim itemListQuery = "SELECT * FROM Item WHERE Type = 'NonInventory' AND Active = true"

                    Me.qboNonInventoryItemList = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.Item)(itemListQuery, _authTicketInfo, "Item")

                End If
            Catch ex As Exception
                MessageBox.Show("There was an error accessing QuickBooks Online " + vbLf + vbLf + ex.Message, "File Selection", MessageBoxButtons.OK)
            End Try


            Me.qbInvAssetAccountList = New List(Of Intuit.Ipp.Data.Account)
            ' Inventory asset choices are other current asset accounts.
            For Each item In (From x As Intuit.Ipp.Data.Account In Me.qbAllAccountList Where (x.AccountType = Intuit.Ipp.Data.AccountTypeEnum.OtherCurrentAsset))
                Me.qbInvAssetAccountList.Add(item)
            Next

            ' The combo gets a copy so its placeholder stays out of qbInvAssetAccountList. No sort
            ' is applied here, and because the test is Count <> 1, an empty list also gets '<Not
            ' Selected>'.
            Dim invAssetAcctList As New List(Of Intuit.Ipp.Data.Account)
            For Each item In Me.qbInvAssetAccountList
                invAssetAcctList.Add(item)
            Next


            If invAssetAcctList.Count <> 1 Then

                Dim newItem As New Intuit.Ipp.Data.Account
                newItem.Id = ""
                newItem.FullyQualifiedName = "<Not Selected>"
                invAssetAcctList.Insert(0, newItem)

            End If

            Me.initializing = True
            Me.cmbInvAssetAccount.DataSource = Nothing
            Me.cmbInvAssetAccount.DataSource = invAssetAcctList
            Me.cmbInvAssetAccount.DisplayMember = "FullyQualifiedName"
            Me.cmbInvAssetAccount.ValueMember = "Id"
            Me.cmbInvAssetAccount.SelectedIndex = 0

            Me.initializing = False


            ' Three separate lists are filled with the same cost of goods sold accounts. Only
            ' qbCOGSAccountList is copied and bound here.
            Me.qbCOGSAccountList = New List(Of Intuit.Ipp.Data.Account)
            For Each item In (From x As Intuit.Ipp.Data.Account In Me.qbAllAccountList Where (x.AccountType = Intuit.Ipp.Data.AccountTypeEnum.CostofGoodsSold))
                Me.qbCOGSAccountList.Add(item)
            Next
            Me.qbCOGSAdultAccountList = New List(Of Intuit.Ipp.Data.Account)
            For Each item In (From x As Intuit.Ipp.Data.Account In Me.qbAllAccountList Where (x.AccountType = Intuit.Ipp.Data.AccountTypeEnum.CostofGoodsSold))
                Me.qbCOGSAdultAccountList.Add(item)
            Next

            Me.qbCOGSMedicalAccountList = New List(Of Intuit.Ipp.Data.Account)
            For Each item In (From x As Intuit.Ipp.Data.Account In Me.qbAllAccountList Where (x.AccountType = Intuit.Ipp.Data.AccountTypeEnum.CostofGoodsSold))
                Me.qbCOGSMedicalAccountList.Add(item)
            Next

            Dim COGSAcctList As New List(Of Intuit.Ipp.Data.Account)
            For Each item In Me.qbCOGSAccountList
                COGSAcctList.Add(item)
            Next


            ' As with inventory assets, zero or several accounts get an unsorted '<Not Selected>'
            ' entry at index 0.
            If COGSAcctList.Count <> 1 Then

                Dim newItem As New Intuit.Ipp.Data.Account
                newItem.Id = ""
                newItem.FullyQualifiedName = "<Not Selected>"
                COGSAcctList.Insert(0, newItem)

            End If

            Me.initializing = True
            Me.cmbCOGSAccount.DataSource = Nothing
            Me.cmbCOGSAccount.DataSource = COGSAcctList
            Me.cmbCOGSAccount.DisplayMember = "FullyQualifiedName"
            Me.cmbCOGSAccount.ValueMember = "Id"
            Me.cmbCOGSAccount.SelectedIndex = 0

            Me.initializing = False

            If processingInvAdjustment Then
                ' As with cash drops, the grid's columns are cleared first, so
                ' SetupQBOInvAdjustXrefGrid always runs when processingInvAdjustment is set.
                Me.qbInvAdjustAccountList = Nothing
                Me.dgvInvAdjustXref.Columns.Clear()
                Me.dgvInvAdjustXref.DataSource = Nothing

                Me.qbInvAdjustAccountList = New List(Of Intuit.Ipp.Data.Account)
                For Each item In (From x As Intuit.Ipp.Data.Account In Me.qbAllAccountList Where (x.AccountType = Intuit.Ipp.Data.AccountTypeEnum.CostofGoodsSold))
                    Me.qbInvAdjustAccountList.Add(item)
                Next


                If Me.dgvInvAdjustXref.Columns.Count < 1 Then
                    Me.SetupQBOInvAdjustXrefGrid()
                End If
            End If

            ' Saved settings are applied only after every combo is bound, because SelectedValue
            ' can only match an item already in a data source. Each Single call enumerates
            ' entityQuery again and throws unless it yields exactly one entity, which sends
            ' control to the outer Catch.
            If Not entityQuery Is Nothing Then
                ' Combo and checkbox values are restored only when ActiveQBORealmID is set. The
                ' snapshots and mapping copies further down are made either way.
                If Not String.IsNullOrEmpty(ActiveQBORealmID) Then

                    ' A saved flag with no value counts as unchecked.
                    If Not entityQuery.Single.ExciseInCOGS.HasValue Then
                        Me.cbExciseInCOGS.Checked = False
                    Else
                        Me.cbExciseInCOGS.Checked = entityQuery.Single.ExciseInCOGS.Value
                    End If

                    ' This runs after the discount list was built, so a saved True here checks
                    ' cbShowDiscount again even if building that list unchecked it.
                    If Not entityQuery.Single.ShowDiscount.HasValue Then
                        Me.cbShowDiscount.Checked = False
                    Else
                        Me.cbShowDiscount.Checked = entityQuery.Single.ShowDiscount.Value
                    End If

                    If Not entityQuery.Single.QBClassID Is Nothing Then
                        ' Selection is by Id through ValueMember. A saved Id of Nothing leaves the
                        ' placeholder, or the only item, selected.
                        Me.cmbQBClass.SelectedValue = entityQuery.Single.QBClassID
                    End If

                    If Not entityQuery.Single.QBDepartmentID Is Nothing Then
                        Me.cmbQBDepartment.SelectedValue = entityQuery.Single.QBDepartmentID
                    End If

                    If Not entityQuery.Single.QBReceiptCustomerItemID Is Nothing Then
                        Me.cmbSalesRecCustomer.SelectedValue = entityQuery.Single.QBReceiptCustomerItemID
                    End If

                    If Not entityQuery.Single.QBLoyaltyItemID Is Nothing Then
                        Me.cmbLoyaltyItem.SelectedValue = entityQuery.Single.QBLoyaltyItemID
                    End If

                    If Not entityQuery.Single.QBFeesItemID Is Nothing Then
                        Me.cmbFeesItem.SelectedValue = entityQuery.Single.QBFeesItemID
                    End If

                    If Not entityQuery.Single.QBCreditItemID Is Nothing Then
                        Me.cmbCreditItem.SelectedValue = entityQuery.Single.QBCreditItemID
                    End If

                    If Not entityQuery.Single.QBAdjustmentItemID Is Nothing Then
                        Me.cmbAdjustmentItem.SelectedValue = entityQuery.Single.QBAdjustmentItemID
                    End If

                    If Not entityQuery.Single.QBDiscountItemID Is Nothing Then
                        Me.cmbDiscountItem.SelectedValue = entityQuery.Single.QBDiscountItemID
                    End If

                    If Not entityQuery.Single.QBTotalSalesOffsetItemID Is Nothing Then
                        Me.cmbTotalSalesOffestItem.SelectedValue = entityQuery.Single.QBTotalSalesOffsetItemID
                    End If

                    ' The return item is restored only when ShowReturn is set on the entity.
                    If Not entityQuery.Single.QBReturnItemID Is Nothing AndAlso entityQuery.Single.ShowReturn Then
                        Me.cmbReturnItem.SelectedValue = entityQuery.Single.QBReturnItemID
                    End If

                    If Not entityQuery.Single.BreakoutAdultMedical.HasValue Then
                        Me.cbBreakoutAdultMedical.Checked = False
                    Else
                        Me.cbBreakoutAdultMedical.Checked = entityQuery.Single.BreakoutAdultMedical.Value
                    End If

                    If Not entityQuery.Single.GroupAdultMedicalBy Is Nothing AndAlso entityQuery.Single.BreakoutAdultMedical Then
                        ' SelectedItem is used because this combo has no ValueMember, so the saved
                        ' value must equal an entry of MeadowAdultMedicalGroupByList.
                        Me.cmbGroupAdultMedicalBy.SelectedItem = entityQuery.Single.GroupAdultMedicalBy
                    End If

                    If Not entityQuery.Single.QBInvAdjustInvAssetAccountID Is Nothing Then
                        Me.cmbInvAssetAccount.SelectedValue = entityQuery.Single.QBInvAdjustInvAssetAccountID
                    End If

                    If Not entityQuery.Single.QBInvAdjustCOGSAccountID Is Nothing Then
                        Me.cmbCOGSAccount.SelectedValue = entityQuery.Single.QBInvAdjustCOGSAccountID
                    End If

                    If Not entityQuery.Single.QBBillAPAccountID Is Nothing Then
                        Me.cmbBillAPAccount.SelectedValue = entityQuery.Single.QBBillAPAccountID
                    End If

                    If Not entityQuery.Single.QBBillExciseCOGSAccountID Is Nothing Then
                        Me.cmbBillExciseCOGSAccount.SelectedValue = entityQuery.Single.QBBillExciseCOGSAccountID
                    End If

                    If Not entityQuery.Single.QBBillShipHandleAccountID Is Nothing Then
                        Me.cmbBillShipHandleAccount.SelectedValue = entityQuery.Single.QBBillShipHandleAccountID
                    End If

                    If Not entityQuery.Single.BillMeadowIDRefNum.HasValue Then
                        Me.cbBillMeadowIDRefNum.Checked = False
                    Else
                        Me.cbBillMeadowIDRefNum.Checked = entityQuery.Single.BillMeadowIDRefNum.Value
                    End If

                    If Not entityQuery.Single.BillUseVendorMap.HasValue Then
                        Me.cbBillUseVendorMap.Checked = False
                    Else
                        Me.cbBillUseVendorMap.Checked = entityQuery.Single.BillUseVendorMap.Value
                    End If

                    ' Each saved vendor mapping becomes a new grid row. Its QuickBooks cell gets
                    ' the vendor Id only when exactly one loaded vendor has that Id, and stays
                    ' blank otherwise. Example: a mapping to Id 42 after the vendor load failed
                    ' gives a blank cell, since qbVendorList is then empty.
                    If Not entityQuery.Single.VendorXref Is Nothing AndAlso entityQuery.Single.VendorXref.Count > 0 Then
                        For Each vendorMap In entityQuery.Single.VendorXref
                            Dim intVendorRowIndex = Me.dgvVendorXref.Rows.Add

                            Me.dgvVendorXref.Rows.Item(intVendorRowIndex).Cells.Item(Me.meadowVendorIdx).Value = vendorMap.MeadowValue

                            If String.IsNullOrEmpty(vendorMap.QBListID) Then
                                Me.dgvVendorXref.Rows.Item(intVendorRowIndex).Cells.Item(Me.qbVendorIdx).Value = ""

                            Else
                                ' The query is deferred, so Count and Single each scan
                                ' qbVendorList again.
                                Dim qboVendorListId = (From x As Intuit.Ipp.Data.Vendor In Me.qbVendorList Where x.Id = vendorMap.QBListID)

                                If qboVendorListId.Count = 1 Then
                                    Me.dgvVendorXref.Rows.Item(intVendorRowIndex).Cells.Item(Me.qbVendorIdx).Value = qboVendorListId.Single.Id
                                Else
                                    Me.dgvVendorXref.Rows.Item(intVendorRowIndex).Cells.Item(Me.qbVendorIdx).Value = ""
                                End If
                            End If
                        Next
                    Else
                        ' With no saved mappings, only the QuickBooks cell of the first existing
                        ' row is blanked.
                        If Me.dgvVendorXref.Rows.Count > 0 Then
                            Me.dgvVendorXref.Rows(0).Cells.Item(Me.qbVendorIdx).Value = ""

                        End If
                    End If

                    If Not entityQuery.Single.QBDropClearingAccountID Is Nothing Then
                        Me.cmbDropClearingAccount.SelectedValue = entityQuery.Single.QBDropClearingAccountID
                    End If

                End If


                Me.initializing = False

                ' The button captions change only on this path. Without an entity they are left as
                ' they were set elsewhere.
                Me.btnEntityAddUpdate.Text = "Update"
                Me.btnEntityClear.Text = "Reset"

                ' Both snapshots are taken from the controls just restored, and the entity's
                ' mappings are then attached to each of them below.
                Me.currentEntity = Me.SetEntityFromEntry
                Me.initialEntity = Me.SetEntityFromEntry

                Dim itemList = New List(Of ProductXref)

                ' Each mapping is copied into a new ProductXref, so later edits to the copies
                ' leave the objects inside entityQuery unchanged.
                For Each item In entityQuery.Single.ProductXref
                    Dim catalogItem As New ProductXref

                    catalogItem.MeadowValue = item.MeadowValue
                    catalogItem.QBItemListID = item.QBItemListID
                    catalogItem.QBInventoryAssetListID = item.QBInventoryAssetListID
                    catalogItem.QBCostOfGoodsSoldListID = item.QBCostOfGoodsSoldListID
                    catalogItem.QBCOGSAdultListID = item.QBCOGSAdultListID
                    catalogItem.QBCOGSMedicalListID = item.QBCOGSMedicalListID

                    itemList.Add(catalogItem)
                Next

                ' Both snapshots reference the same itemList instance, so adding or removing a
                ' mapping through one is seen in the other. The same holds for the payment, tax
                ' and vendor lists below.
                Me.currentEntity.ProductXref = itemList
                Me.initialEntity.ProductXref = itemList

                Dim itemPayList = New List(Of PaymentXref)
                ' A Nothing PaymentItemXref gives an empty list rather than Nothing.
                If Not entityQuery.Single.PaymentItemXref Is Nothing Then
                    For Each item In entityQuery.Single.PaymentItemXref
                        Dim itemPaymentItem As New PaymentXref

                        itemPaymentItem.MeadowValue = item.MeadowValue
                        itemPaymentItem.QBPaymentMethodListID = item.QBPaymentMethodListID
                        itemPaymentItem.QBDepositAccountListID = item.QBDepositAccountListID
                        itemPaymentItem.QBCMPaymentItemListID = item.QBCMPaymentItemListID
                        itemPaymentItem.QBCMPaymentOffsetListID = item.QBCMPaymentOffsetListID
                        itemPayList.Add(itemPaymentItem)
                    Next

                End If

                Me.currentEntity.PaymentItemXref = itemPayList
                Me.initialEntity.PaymentItemXref = itemPayList

                Dim taxItemList = New List(Of MeadowXref)

                For Each item In entityQuery.Single.TaxItemXref
                    Dim catalogItem As New MeadowXref

                    catalogItem.MeadowValue = item.MeadowValue
                    catalogItem.QBListID = item.QBListID

                    taxItemList.Add(catalogItem)
                Next

                Me.currentEntity.TaxItemXref = taxItemList
                Me.initialEntity.TaxItemXref = taxItemList

                Dim VendorXrefList = New List(Of MeadowXref)

                ' As with payments, a Nothing VendorXref gives an empty list.
                If Not entityQuery.Single.VendorXref Is Nothing Then
                    For Each vendor In entityQuery.Single.VendorXref
                        Dim VendorXref As New MeadowXref

                        VendorXref.MeadowValue = vendor.MeadowValue
                        VendorXref.QBListID = vendor.QBListID

                        VendorXrefList.Add(VendorXref)
                    Next

                End If

                Me.currentEntity.VendorXref = VendorXrefList
                Me.initialEntity.VendorXref = VendorXrefList
            End If

            ' The mapping links are enabled on every path that gets here, with or without an
            ' entity, and their visited state is cleared.
            Me.lnkMapProducts.Enabled = True
            Me.lnkMapProducts.LinkVisited = False
            Me.lnkMapPayments.Enabled = True
            Me.lnkMapPayments.LinkVisited = False
            Me.lnkMapTaxes.Enabled = True
            Me.lnkMapTaxes.LinkVisited = False

            If Not String.IsNullOrEmpty(Me.cmbEntityQBFile.SelectedValue) Then

                Me.btnEntityDelete.Enabled = True
                Me.btnEntityAddUpdate.Enabled = True
                Me.btnEntityClear.Enabled = True
                ' Green text with the company name replaces the red loading text once every load
                ' and binding step has finished.
                Me.lblQBFileStatus.ForeColor = Color.Green
                Me.lblQBFileStatus.Text = cmbEntityQBFile.SelectedItem.QBCompanyname
                Me.lblQBFileStatus.Refresh()

            End If

        Catch ex As Exception
            ' When an inner exception is present, its message replaces the outer one instead of
            ' being appended, unlike the preferences handler.
            Dim errMessage = "Error updating QuickBooks Selection lists." & vbLf & vbLf
            If ex.InnerException Is Nothing Then
                errMessage &= ex.Message
            Else
                errMessage &= ex.InnerException.Message
            End If
            MessageBox.Show(errMessage)

            ' ResetEntity runs after any error that escaped the inner Try blocks, such as a Single
            ' call on an entity query that did not yield exactly one entity.
            ResetEntity()
        Finally
            Me.NormalCursor()
        End Try

    End Sub

End Class
