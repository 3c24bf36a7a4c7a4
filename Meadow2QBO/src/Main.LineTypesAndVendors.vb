' Builds QuickBooks Online transaction lines and posts Bills and Vendors for the Main form through
' a QBOnlineHelper instance and its auth ticket. Each line builder returns a new
' Intuit.Ipp.Data.Line whose DetailType matches the detail object stored in AnyIntuitObject, with
' an optional line number, class and description. AddBillToQB takes the lines a caller has already
' collected, appends expense, excise and ship/handling lines, looks the vendor up by DisplayName
' and then adds the Bill, reporting results through ByRef flags. AdjustVendorName shortens a name,
' and AddVendor creates a vendor from a Meadow DataRow. The methods share form state such as
' entity, classTrackingEnabled, companyPreferences, hideGUI, cmbSelectLocation and the two log
' files.
Imports Meadow2QBO.CommonMethod
Imports Meadow2QBO.AppMethodHelper
Imports Meadow2QBO.QBMethodHelper
Imports System.Data.SqlClient
Imports QBOnlineHelper
Imports AppClassHelper
Imports AppClassHelper.MeadowEntity
Imports ApplicationUpdater.UpdateUtilities
Imports MeadowAPIHelper.MeadowAPIHelper
Imports Intuit.Ipp.Data

Partial Public Class Main
    Inherits System.Windows.Forms.Form
#Region "Meadow Customized Line Types"

    ''' <summary>
    ''' Builds a sales item line that refers to an item by its QuickBooks Id. With the default
    ''' lineCtr of 0, LineNum is left unset. An empty or Nothing classRefID leaves the line without
    ''' a class.
    ''' </summary>
    Private Function CreateTxnSalesItemLine(ByVal itemRefId As String, ByVal amount As Decimal, Optional ByVal classRefID As String = "", Optional lineCtr As Integer = 0, Optional description As String = "") As Intuit.Ipp.Data.Line
        'Create txn line object
        Dim line As New Intuit.Ipp.Data.Line
        'Add line number if needed
        If lineCtr > 0 Then
            ' LineNum is a string property, so a counter of 3 is stored as "3".
            line.LineNum = lineCtr.ToString
        End If
        'Set sales item line
        line.DetailType = LineDetailTypeEnum.SalesItemLineDetail
        ' The SDK pairs value properties with a Specified flag, and the value is only serialized
        ' when that flag is True. This applies to DetailType here and to Amount further down.
        line.DetailTypeSpecified = True
        'Create detail line object
        Dim salesItemLineDetail As New Intuit.Ipp.Data.SalesItemLineDetail
        'Set item
        Dim itemRef As New Intuit.Ipp.Data.ReferenceType
        itemRef.Value = itemRefId
        ' Only Value is set on the reference, so QuickBooks resolves the item by Id alone and no
        ' name is sent.
        salesItemLineDetail.ItemRef = itemRef
        'Description
        line.Description = description
        'Set sales item detail to line
        line.AnyIntuitObject = salesItemLineDetail
        'Set line amount
        line.AmountSpecified = True
        line.Amount = amount
        'Set class
        If Not String.IsNullOrEmpty(classRefID) Then
            Dim classRef As New Intuit.Ipp.Data.ReferenceType
            classRef.Value = classRefID
            ' The class is attached to the SalesItemLineDetail, not to the Line itself.
            salesItemLineDetail.ClassRef = classRef
        End If
        If Not String.IsNullOrEmpty(description) Then
            line.Description = description
        End If
        Return line

    End Function
    ''' <summary>
    ''' Builds a description-only line that carries a subtotal. Unlike the other builders, LineNum
    ''' is always set, even when lineCtr is 0.
    ''' </summary>
    Private Function CreateTxnSubtotalLine(ByVal lineCtr As Integer, ByVal amount As Decimal, ByVal subtotalType As String) As Intuit.Ipp.Data.Line

        Dim line As New Intuit.Ipp.Data.Line

        line.LineNum = lineCtr.ToString
        'Set line amount
        line.AmountSpecified = True
        line.Amount = amount
        ' "C2" formats with the current culture's currency. For example, subtotalType "Food" and
        ' amount 12.5 give "Food Subtotal: $12.50" under en-US settings.
        line.Description = subtotalType & " Subtotal: " & amount.ToString("C2")
        'Set line detail type to description only
        line.DetailType = LineDetailTypeEnum.DescriptionOnly
        line.DetailTypeSpecified = True
        ' The DescriptionLineDetail stays empty. The amount and text live on the Line itself.
        Dim subtotalLineDetail As New Intuit.Ipp.Data.DescriptionLineDetail
        line.AnyIntuitObject = subtotalLineDetail
        Return line

    End Function
    ''' <summary>
    ''' Builds a discount line posted to the company's default discount account. LineNum, class and
    ''' description are applied only when lineCtr &gt; 0 or the strings are non-empty.
    ''' </summary>
    Private Function CreateTxnDiscountLine(ByVal amount As Decimal, Optional ByVal classRefID As String = "", Optional lineCtr As Integer = 0, Optional description As String = "") As Intuit.Ipp.Data.Line
        'Create txn line object
        Dim line As New Intuit.Ipp.Data.Line
        'Add line number if needed
        If lineCtr > 0 Then
            line.LineNum = lineCtr.ToString
        End If
        'Set Discount line
        line.DetailType = LineDetailTypeEnum.DiscountLineDetail
        line.DetailTypeSpecified = True
        'Create detail line object
        Dim discountLineDetail As New Intuit.Ipp.Data.DiscountLineDetail
        line.AnyIntuitObject = discountLineDetail
        'Set line amount
        line.AmountSpecified = True
        line.Amount = amount
        'Set discount account
        Dim accountRef As New Intuit.Ipp.Data.ReferenceType
        ' Reads companyPreferences.SalesFormsPrefs, so the company preferences must be loaded
        ' before this is called, or the member access fails.
        accountRef.Value = companyPreferences.SalesFormsPrefs.DefaultDiscountAccount
        discountLineDetail.DiscountAccountRef = accountRef
        'Set class
        If Not String.IsNullOrEmpty(classRefID) Then
            Dim classRef As New Intuit.Ipp.Data.ReferenceType
            classRef.Value = classRefID
            ' The class goes on the DiscountLineDetail, in the same way as on sales item lines.
            discountLineDetail.ClassRef = classRef
        End If
        'Set discount description
        If Not String.IsNullOrEmpty(description) Then
            line.Description = description
        End If
        Return line

    End Function
    ''' <summary>
    ''' Shared and free of form state: it builds one debit or credit line for a journal entry. The
    ''' caller is responsible for making the debit and credit lines it builds balance.
    ''' </summary>
    Private Shared Function CreateTxnJournalEntryLine(ByVal postingType As Intuit.Ipp.Data.PostingTypeEnum, ByVal accountRefID As String, ByVal amount As Decimal, Optional ByVal classRefId As String = "", Optional ByVal description As String = "") As Intuit.Ipp.Data.Line

        'Create txn line object
        Dim line As New Intuit.Ipp.Data.Line
        'Set line detail type to Journal Entry
        line.DetailType = LineDetailTypeEnum.JournalEntryLineDetail
        line.DetailTypeSpecified = True
        'Create journal entry line detail object
        Dim journalEntryLineDetail As New Intuit.Ipp.Data.JournalEntryLineDetail
        journalEntryLineDetail.PostingType = postingType
        ' Without PostingTypeSpecified the Debit/Credit value would not be serialized.
        journalEntryLineDetail.PostingTypeSpecified = True
        Dim accountRef As New Intuit.Ipp.Data.ReferenceType
        accountRef.Value = accountRefID
        journalEntryLineDetail.AccountRef = accountRef
        If Not String.IsNullOrEmpty(classRefId) Then
            Dim classRef As New Intuit.Ipp.Data.ReferenceType
            classRef.Value = classRefId
            journalEntryLineDetail.ClassRef = classRef
        End If
        'Set line detail to txn line object
        line.AnyIntuitObject = journalEntryLineDetail
        'Set line amount
        line.AmountSpecified = True
        line.Amount = amount
        ' An empty description leaves Description unset instead of assigning an empty string.
        If Not String.IsNullOrEmpty(description) Then
            line.Description = description
        End If
        Return line

    End Function

#End Region

    ''' <summary>
    ''' Completes and posts one Bill. bill is replaced by the object QuickBooks returns, and
    ''' vendorList by the lookup result. allBillsCreated and validBillItems are only ever set to
    ''' False here and someBillsCreated only to True, so the caller must initialize them. When
    ''' ExciseInCOGS is set, totalExciseTaxAmount is reduced in the caller's variable.
    ''' </summary>
    Private Sub AddBillToQB(ByRef nextBillProcessDate As Date, ByRef bill As Bill, ByVal billLines As List(Of Line), ByVal expenseLine As Line, ByRef vendorList As List(Of Vendor), ByRef validBillItems As Boolean, ByRef allBillsCreated As Boolean, ByRef someBillsCreated As Boolean, ByVal lineExciseTaxAmount As Decimal, ByRef totalExciseTaxAmount As Decimal, ByVal shipHandleAmount As Decimal, ByVal _authTicketInfo As QBOnlineHelper.QBOnlineHelper.AuthTicketInfo, ByVal _qBOnlineHelper As QBOnlineHelper.QBOnlineHelper)
        ' A Nothing or zero-amount expense line is dropped, so a bill is only posted when
        ' billLines already has lines or this line is non-zero.
        If expenseLine IsNot Nothing Then
            If (expenseLine.Amount <> 0) Then
                'Add expense line to valid lines.
                billLines.Add(expenseLine)
            End If

        End If
        'Only process valid expense lines
        If billLines.Count > 0 Then
            'Add another line for Excise Tax if needed
            If entity.ExciseInCOGS IsNot Nothing AndAlso entity.ExciseInCOGS Then
                'If excise tax amount is to be added to account for COGS instead of other tax amounts then deduct it from total excise amount
                'so we do not double count it as other tax.
                totalExciseTaxAmount = totalExciseTaxAmount - lineExciseTaxAmount
            End If
            ' For example, totalExciseTaxAmount 10 with lineExciseTaxAmount 4 and ExciseInCOGS set
            ' leaves 6, which is posted as one line to QBBillExciseCOGSAccountID. Any non-zero
            ' result, including a negative one, produces the line.
            If totalExciseTaxAmount <> 0 Then
                expenseLine = New Intuit.Ipp.Data.Line
                expenseLine.DetailType = LineDetailTypeEnum.AccountBasedExpenseLineDetail
                expenseLine.DetailTypeSpecified = True
                expenseLine.Amount = totalExciseTaxAmount
                expenseLine.AmountSpecified = True
                Dim expenseLineDetail = New Intuit.Ipp.Data.AccountBasedExpenseLineDetail
                Dim expenseAccountRef = New Intuit.Ipp.Data.ReferenceType
                expenseAccountRef.Value = entity.QBBillExciseCOGSAccountID
                expenseLineDetail.AccountRef = expenseAccountRef
                ' A class is added only when class tracking is on, and it always uses the entity's
                ' QBClassID.
                If classTrackingEnabled Then
                    Dim expenseClassRef = New Intuit.Ipp.Data.ReferenceType
                    expenseClassRef.Value = entity.QBClassID
                    expenseLineDetail.ClassRef = expenseClassRef
                End If
                expenseLine.AnyIntuitObject = expenseLineDetail
                billLines.Add(expenseLine)
            End If
            'Add line for Ship/Handling amount if needed
            If shipHandleAmount <> 0 Then
                ' The ship/handling line has the same shape as the excise line but posts to
                ' QBBillShipHandleAccountID. As with excise, any non-zero amount is added.
                expenseLine = New Intuit.Ipp.Data.Line
                expenseLine.DetailType = LineDetailTypeEnum.AccountBasedExpenseLineDetail
                expenseLine.DetailTypeSpecified = True
                expenseLine.Amount = shipHandleAmount
                expenseLine.AmountSpecified = True
                Dim expenseLineDetail = New Intuit.Ipp.Data.AccountBasedExpenseLineDetail
                Dim expenseAccountRef = New Intuit.Ipp.Data.ReferenceType
                expenseAccountRef.Value = entity.QBBillShipHandleAccountID
                expenseLineDetail.AccountRef = expenseAccountRef
                If classTrackingEnabled Then
                    Dim expenseClassRef = New Intuit.Ipp.Data.ReferenceType
                    expenseClassRef.Value = entity.QBClassID
                    expenseLineDetail.ClassRef = expenseClassRef
                End If
                expenseLine.AnyIntuitObject = expenseLineDetail
                billLines.Add(expenseLine)
            End If
            'Add the bill lines including Excise and ship/handle
            If billLines.Count > 0 Then
                ' Replaces whatever lines the bill held with the full list, including the excise
                ' and ship/handling lines just appended.
                bill.Line = billLines.ToArray
                Try
                    'Check for valid vendor information and create Bill in QuickBooks
                    If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                        ' Reached only when realmId is non-empty. With an empty realmId nothing is
                        ' posted, logged or flagged. The list is reset here so a failed lookup
                        ' leaves an empty list rather than the caller's old one.
                        vendorList = New List(Of Intuit.Ipp.Data.Vendor)
                        Try
                            'Check for valid vendor and create Bill in QuickBooks
                            Dim strQuery As String = "Select * FROM Vendor WHERE DisplayName = '" & _qBOnlineHelper.EscapeText(bill.VendorRef.name) & "'"
                            ' Matches the vendor by exact DisplayName, with the name passed
                            ' through EscapeText before being placed in the quoted query. If the
                            ' query throws, the error is logged and the empty list falls through
                            ' to the "not in QuickBooks" branch below.
                            vendorList = _qBOnlineHelper.GetList(Of Vendor)(strQuery, _authTicketInfo, "")
                        Catch ex As Exception
                            LogEntry(logErrorFile, "Exception while reading QBO Vendor '" & bill.VendorRef.name & "' during Bills processing on " & nextBillProcessDate.ToShortDateString & ": " & ex.Message, True)
                            If Not hideGUI Then
                                MessageBox.Show("Exception while reading QBO Vendor '" & bill.VendorRef.name & "' during Bills processing on " & nextBillProcessDate.ToShortDateString & ":" & ControlChars.Lf & ControlChars.Lf & ex.Message)
                            End If
                            If ex.InnerException IsNot Nothing AndAlso Not String.IsNullOrEmpty(ex.InnerException.Message) Then
                                LogEntry(logErrorFile, ControlChars.Tab & "Inner Exception: " & ex.InnerException.Message, True)
                            End If
                        End Try
                        ' The bill is never posted for an unknown vendor. This method does not
                        ' create vendors; that is done separately by AddVendor.
                        If vendorList.Count = 0 Then
                            LogEntry(logFile, "Vendor " & bill.VendorRef.name & " is not in QuickBooks. Bill Ref " & bill.DocNumber & " is not added", False)
                            LogEntry(logErrorFile, "Vendor " & bill.VendorRef.name & "is not in QuickBooks. Bill Ref " & bill.DocNumber & " is not added", True)
                            allBillsCreated = False
                            validBillItems = False
                        Else
                            'The vendor is already in QB
                            Try
                                'Call QB SDK to Add Bill
                                bill = _qBOnlineHelper.Add(Of Intuit.Ipp.Data.Bill)(_authTicketInfo, bill)
                                ' bill now holds the QuickBooks response, so the DocNumber and
                                ' TotalAmt logged next are the values stored in QuickBooks.
                                someBillsCreated = True
                                LogEntry(logFile, "Bill created: Vendor " & bill.VendorRef.name & ", Bill Ref " & bill.DocNumber & " on " & nextBillProcessDate.ToShortDateString & " for " & bill.TotalAmt.ToString("C2"), False)
                            Catch ex As Exception
                                ' This inner handler logs and optionally shows the add failure
                                ' itself, so the exception does not reach the outer Catch.
                                LogEntry(logErrorFile, "Exception while adding Bill for Vendor '" & vendorList(0).DisplayName & "' during Bills processing on " & nextBillProcessDate.ToShortDateString & ": " & ex.Message, True)
                                If ex.InnerException IsNot Nothing AndAlso Not String.IsNullOrEmpty(ex.InnerException.Message) Then
                                    LogEntry(logErrorFile, ControlChars.Tab & "Inner Exception: " & ex.InnerException.Message, True)
                                End If
                                If Not hideGUI Then
                                    Dim strError As String = "Exception while adding Bill for Vendor '" & vendorList(0).DisplayName & "' during Bills processing on " & nextBillProcessDate.ToShortDateString & ":" & ControlChars.Lf & ControlChars.Lf & ex.Message
                                    If ex.InnerException IsNot Nothing AndAlso Not String.IsNullOrEmpty(ex.InnerException.Message) Then
                                        strError += ControlChars.Lf & ControlChars.Lf & "See Processing Error log for more information"
                                    End If
                                    MessageBox.Show(strError)
                                End If
                            End Try
                        End If
                    End If
                Catch ex As Exception
                    ' Handles exceptions raised outside the two inner handlers, marks both flags
                    ' False and writes the details to both logs.
                    Dim msg = "Error Message: " & ex.Message
                    If ex.InnerException IsNot Nothing AndAlso Not String.IsNullOrEmpty(ex.InnerException.Message) Then
                        msg += ControlChars.Lf & ControlChars.Lf & "Inner Exception: " & ex.InnerException.Message
                    End If
                    ' Assumes the selected item of cmbSelectLocation is a MeadowEntity; the CType
                    ' conversion fails otherwise.
                    LogEntry(logFile, "QuickBooks SDK error while processing " & CType(cmbSelectLocation.SelectedItem, MeadowEntity).EntityName & " Bill for Vendor " & bill.VendorRef.name & " on " & nextBillProcessDate.ToShortDateString, False)
                    LogEntry(logFile, msg, False)
                    LogEntry(logErrorFile, "QuickBooks SDK error while processing " & CType(cmbSelectLocation.SelectedItem, MeadowEntity).EntityName & " Bill for Vendor " & bill.VendorRef.name & " on " & nextBillProcessDate.ToShortDateString, True)
                    LogEntry(logErrorFile, msg, True)
                    allBillsCreated = False
                    validBillItems = False
                    If Not hideGUI Then
                        MessageBox.Show("QuickBooks SDK error while processing Bills:" & ControlChars.Lf & ControlChars.Lf & msg)
                    End If
                End Try
            Else
                LogEntry(logFile, "WARNING - Bill is not created: No non-zero Item or Expense lines for Vendor " & bill.VendorRef.name & ", Bill Ref " & bill.DocNumber & " on " & nextBillProcessDate.ToShortDateString, False)
            End If
        Else
            ' Reached when there were no collected lines and the expense line was Nothing or zero.
            ' Excise and ship/handling amounts alone never produce a bill.
            LogEntry(logFile, "Bill not added: No valid expense lines were created while processing Bill Ref " & bill.DocNumber & " for  Vendor " & bill.VendorRef.name & " on " & nextBillProcessDate.ToShortDateString, False)
            LogEntry(logErrorFile, "Bill not added: No valid expense lines were created while processing Bill Ref " & bill.DocNumber & " for  Vendor " & bill.VendorRef.name & " on " & nextBillProcessDate.ToShortDateString, True)
        End If
    End Sub
    ''' <summary>
    ''' Max length on QB Vendor • FullName property is 41 characters. If the max length is exceeded, trim the name to the max allowed length. Also, 
    ''' the ":" and leading space(s) cannot be in FullName property. If found, trim the name to the location where the ":" was included 
    ''' </summary>
    ''' <param name="fullName"></param>
    ''' <returns></returns>
    Private Function AdjustVendorName(ByVal fullName As String) As String
        ' Cuts the name to at most 41 characters and then to the text before the first colon,
        ' trimming after each cut. For example, "Acme Supply: West" gives "Acme Supply", and a
        ' name starting with ":" gives "". A name of 41 characters or fewer without a colon is
        ' returned as is, untrimmed. fullName must not be Nothing.
        Dim vendorName = fullName
        If fullName.Length > 41 Then
            vendorName = fullName.Substring(0, 41).Trim
        End If
        Dim idx = vendorName.IndexOf(":")
        ' With idx = -1 (no colon) the name is kept. With idx = 0 nothing precedes the colon, so
        ' an empty string is returned and callers must handle it.
        If idx > 0 Then
            vendorName = vendorName.Substring(0, idx).Trim
        ElseIf idx = 0 Then
            vendorName = ""
        End If
        Return vendorName
    End Function
    ''' <summary>
    ''' Add Vendor to QB based on available data in Meadow
    ''' </summary>
    ''' <param name="_authTicketInfo"></param>
    ''' <param name="_qBOnlineHelper"></param>
    ''' <param name="vendorName"></param>
    ''' <param name="vendorRow"></param>
    ''' <returns>Added Vendor. Nothing if Vendor is not added</returns>
    Private Function AddVendor(ByVal _authTicketInfo As QBOnlineHelper.QBOnlineHelper.AuthTicketInfo, ByVal _qBOnlineHelper As QBOnlineHelper.QBOnlineHelper, ByVal vendorName As String, ByVal vendorRow As DataRow) As Intuit.Ipp.Data.Vendor

        ' Builds an active vendor from the row's contact, phone, email and address columns, which
        ' must exist in the row. A DBNull value converts to "" and is treated as missing, so that
        ' field is skipped.
        Dim vendor As New Intuit.Ipp.Data.Vendor

        vendor.DisplayName = vendorName
        vendor.Active = True
        vendor.ActiveSpecified = True

        'Add Contact Name if any
        If Not String.IsNullOrEmpty(vendorRow.Item("contact").ToString.Trim) Then
            vendor.ContactName = vendorRow.Item("contact").ToString.Trim
        End If

        'Add Company Phone
        If Not String.IsNullOrEmpty(vendorRow.Item("phone").ToString.Trim) Then
            Dim phone As New Intuit.Ipp.Data.TelephoneNumber
            phone.FreeFormNumber = vendorRow.Item("phone").ToString.Trim
            vendor.PrimaryPhone = phone
        End If

        'Add Company Email
        If Not String.IsNullOrEmpty(vendorRow.Item("email").ToString.Trim) Then
            Dim email As New Intuit.Ipp.Data.EmailAddress
            email.Address = vendorRow.Item("email").ToString.Trim
            vendor.PrimaryEmailAddr = email
        End If

        'Add Address
        If Not String.IsNullOrEmpty(vendorRow.Item("address").ToString.Trim) Then
            ' The address is split on commas and each trimmed part fills Line1 to Line5 in order.
            ' For example, "12 Main St, Suite 4, Springfield" fills Line1 "12 Main St", Line2
            ' "Suite 4" and Line3 "Springfield".
            Dim address() As String = (vendorRow.Item("address").ToString.Trim).Split(","c)
            Dim billAddr As New Intuit.Ipp.Data.PhysicalAddress
            For addressCtr As Integer = 0 To address.Length - 1
                Select Case addressCtr
                    Case 0
                        billAddr.Line1 = address(addressCtr).Trim
                    Case 1
                        billAddr.Line2 = address(addressCtr).Trim
                    Case 2
                        billAddr.Line3 = address(addressCtr).Trim
                    Case 3
                        billAddr.Line4 = address(addressCtr).Trim
                    Case 4
                        billAddr.Line5 = address(addressCtr).Trim
                    Case Else
                        ' Parts beyond the fifth are not stored. One log line is written for each
                        ' extra part, so a seven-part address logs twice.
                        LogEntry(logFile, CType(cmbSelectLocation.SelectedItem, MeadowEntity).EntityName & " Vendor '" & vendorName & "' Address has more than 5 components in Meadow. Review results in QuickBooks.", False)
                End Select
            Next
            vendor.BillAddr = billAddr
        End If

        Try
            ' On success the returned vendor, which carries its QuickBooks Id, replaces the local
            ' object.
            vendor = _qBOnlineHelper.Add(Of Intuit.Ipp.Data.Vendor)(_authTicketInfo, vendor)
        Catch ex As Exception
            LogEntry(logFile, "Vendor not added: QuickBooks SDK error while processing " & CType(cmbSelectLocation.SelectedItem, MeadowEntity).EntityName & ", Vendor " & vendorName, False)
            LogEntry(logFile, "Error message: " & ex.Message, False)
            LogEntry(logErrorFile, "Vendor not added: QuickBooks SDK error while processing " & CType(cmbSelectLocation.SelectedItem, MeadowEntity).EntityName & ", Vendor " & vendorName, True)
            LogEntry(logErrorFile, "Error message: " & ex.Message, True)
            If Not hideGUI Then
                MessageBox.Show("Error adding Vendor:" & ControlChars.Lf & ControlChars.Lf & ex.Message)
            End If
            ' Nothing is the failure signal that callers check. The error has already been logged
            ' and, unless the GUI is hidden, shown.
            vendor = Nothing
        End Try

        ' Success and failure are each logged once more here, after the SDK call.
        If vendor IsNot Nothing Then
            LogEntry(logFile, CType(cmbSelectLocation.SelectedItem, MeadowEntity).EntityName & " Vendor '" & vendorName & "' has been added to QuickBooks.", False)
        Else
            LogEntry(logFile, "Warning: Issue adding vendor information. Custom field data for " & CType(cmbSelectLocation.SelectedItem, MeadowEntity).EntityName & " Vendor '" & vendorName & "' has not been added to QuickBooks.", False)
        End If
        Return vendor

    End Function

    ''' <summary>
    ''' Standard form disposal: the components container is released only on explicit disposal. The
    ''' base Dispose sits in Finally so it runs even if components.Dispose throws.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
