' Runs the form's processing buttons. Each handler builds a new MeadowData and MeadowAPI for the
' current entity, awaits the receipts or bills routine, reports completion unless hideGUI is set,
' then resets the location selection, status labels and date controls. SalesReceipts connects to
' QuickBooks Online using the stored file info whose realm matches the selected entity, then
' reloads that entity's saved settings and works out a date range. It loads returns and then
' sales, and calls ProcessReceipts only when neither load recorded a validation error. The
' handlers and SalesReceipts share class fields: meadowData, MeadowAPI, entity, the auth ticket,
' the QBO helper and ActiveQBORealmID.
Imports Intuit.Ipp.Data
Imports System.IO
Imports System.Security.Cryptography
Imports QBOnlineHelper.QBOnlineHelper
Imports APIHelper
Imports QBNet_Main
Imports System.Management
Imports MeadowAPIHelper
Imports ZALROVIOEncryption

Partial Public Class Main
    Inherits Form


    ''' <summary>
    ''' Receipts and bills run one after the other: each list holds a single task, so awaiting
    ''' WhenAll finishes receipts before bills starts. MeadowAPI is built from the entity field as
    ''' it stands before SalesReceipts reassigns it from the combo box.
    ''' </summary>
    Private Async Sub btnProcessSelected_Click(sender As Object, e As EventArgs) Handles btnProcessSelected.Click

        Dim taskList As New List(Of Task)
        Dim msg As String
        meadowData = New MeadowData

        'Set the API Helper for the selected Entity
        MeadowAPI = New MeadowAPI(entity.MeadowAPIClientKey, isMeadowSandbox)

        If cbProcessReceipts.Checked Then
            taskList.Add(SalesReceipts)
            Await Task.WhenAll(taskList)
        End If

        If cbProcessBills.Checked Then
            taskList = New List(Of Task)
            taskList.Add(Bills)
            Await Task.WhenAll(taskList)
        End If

        If cbProcessVendorCredits.Checked Then

        End If

        If cbCashDrop.Checked Then

        End If

        If cbInvAdjustment.Checked Then

        End If

        ' hideGUI suppresses the completion dialog, but the form reset below still runs.
        If Not hideGUI Then
            msg = "Processing is completed"
            MessageBox.Show(msg, "Processing Complete", MessageBoxButtons.OK)
        End If

        cmbSelectLocation.SelectedIndex = 0
        lblQBFileStatus.ForeColor = Color.Black
        lblQBFileStatus.Text = ""
        lblQBFileStatus.Refresh()
        ResetForm()

    End Sub


    ''' <summary>
    ''' Same flow as the combined handler for receipts only. It also clears the single-date and
    ''' cutoff controls so the next run starts from the default date range.
    ''' </summary>
    Private Async Sub btnProcessReceipts_Click(sender As Object, e As EventArgs) Handles btnProcessReceipts.Click

        lblExcelStatus.Text = "Initializing Sales data"
        lblExcelStatus.Refresh()

        meadowData = New MeadowData
        'Set the API Helper for the selected Entity
        MeadowAPI = New MeadowAPI(entity.MeadowAPIClientKey, isMeadowSandbox)

        Await SalesReceipts()

        If Not hideGUI Then
            ' Any validation error recorded by SalesReceipts turns this into the "completed with
            ' errors" message.
            If meadowData.ValidationErrors.Count = 0 Then
                MessageBox.Show("Invoice processing is completed", "Processing Complete", MessageBoxButtons.OK)
            Else
                MessageBox.Show("Invoice processing is completed with errors." & vbLf & vbLf & "Please review the processing logs.", "Processing Complete", MessageBoxButtons.OK)
            End If

        End If

        cmbSelectLocation.SelectedIndex = 0
        lblQBFileStatus.ForeColor = Color.Black
        lblQBFileStatus.Text = ""
        lblQBFileStatus.Refresh()

        dtCutoffDate.Visible = False
        dtReceipts.Visible = False
        cbSingleDate.Checked = False
        cbCutoffDate.Checked = False
        lblStatus.Text = ""
        lblStatus.Refresh()

        ResetForm()

    End Sub

    Private Async Function SalesReceipts() As Task

        entity = cmbSelectLocation.SelectedItem
        ' A fresh error list on each run means the checks further down count only this run's load
        ' failures.
        meadowData.ValidationErrors = New List(Of String)

        ' With no realm ID on the entity, nothing is connected, fetched or posted.
        If Not String.IsNullOrEmpty(entity.QBRealmID) Then

            'Connect to the QBO connection for the selected entity
            lblQBFileStatus.ForeColor = Color.Red
            lblQBFileStatus.Text = ("Connecting to " & DirectCast(cmbSelectLocation.SelectedItem, MeadowEntity).EntityName)
            lblQBFileStatus.Refresh()
            _authTicketInfo = New QBOnlineHelper.QBOnlineHelper.AuthTicketInfo
            _qBOnlineHelper = New QBOnlineHelper.QBOnlineHelper(qboConnection.ClientID,
                                                            qboConnection.ClientSecret,
                                                            qboConnection.RedirectURL,
                                                            qboEnvironment,
                                                            qboConnection.QueryBaseURL, "", "")
            Dim QBRealmID = DirectCast(cmbSelectLocation.SelectedItem, MeadowEntity).QBRealmID
            qboFileInfoList = appSettings.QBOFileInfoList
            Dim file = From x In qboFileInfoList
                Where x.QBPathOrRealm = QBRealmID
            ' Connecting requires exactly one stored file for the realm. With zero or duplicate
            ' matches, QBORealmID is cleared and no connection is attempted.
            If file.Count = 1 Then
                _authTicketInfo.realmId = file.Single.QBPathOrRealm
                _authTicketInfo.refreshToken = file.Single.RefreshToken
                _authTicketInfo.authTicket = file.Single.AuthTicket
                Await ConnectToQBO(qboFileInfoList, file)

            Else
                QBORealmID = ""
            End If
            ' Set before the lookup and cleared in the Finally at the end, so it marks the realm
            ' only while this run is active.
            ActiveQBORealmID = entity.QBRealmID
            Dim activeFile = From x In appSettings.QBOFileInfoList
         Where x.QBPathOrRealm = ActiveQBORealmID

            Dim CompanyName As String = ""
            ' Without a single matching file, the label turns green but shows an empty company
            ' name.
            If activeFile.Count = 1 Then CompanyName = activeFile.Single.QBCompanyname
            lblQBFileStatus.ForeColor = Color.Green
            lblQBFileStatus.Text = CompanyName
            lblQBFileStatus.Refresh()

            'Check-in with the product website
            If entity.MeadowID IsNot Nothing Then
                Dim identifier = "Meadow - " & entity.MeadowID
                ' The check-in result only sets checkedIn. A failed check-in does not stop
                ' processing.
                If APIHelper.CheckinModule.GeneralProductActivity(identifier, CInt("57"), isTestWebAPI, My.Settings.ZALROVIOUserName, "https://www.vendor-portal.example") Then
                    checkedIn = True
                End If
            End If

            Dim selectedEntity = From x In appSettings.MeadowEntitySettings
                        Where x.Id = DirectCast(cmbSelectLocation.SelectedItem, MeadowEntity).Id
            ' Replaces the combo-box object with the stored settings entry of the same Id, so
            ' ReceiptLastProcessed comes from the app settings.
            If selectedEntity.Count = 1 Then entity = selectedEntity.Single

            'if a cutoff date is used, then check if the date is after the entity's last processed date, if not validation error is given
            If cbCutoffDate.Checked And Date.Compare(dtCutoffDate.Value.Date, entity.ReceiptLastProcessed) <= 0 Then
                MessageBox.Show("Cutoff Date is on or before the last processed Date (" & entity.ReceiptLastProcessed.ToShortDateString & ")")
                dbErrMessage = "Cutoff Date is on before the last processed Date (" & entity.ReceiptLastProcessed.ToShortDateString & ")"
                ' Jumping to the label skips the fetch and post blocks and their Finally. The
                ' status label therefore keeps showing the company name rather than "Not
                ' connected".
                GoTo Exit_Sales
            End If

            ' By default the range runs from the day after the last processed date to yesterday at
            ' the current time of day. For example, if the last processed date is the 10th and the
            ' run is on the 15th, the range is the 11th to the 14th.
            Dim startDate As Date = entity.ReceiptLastProcessed.AddDays(1)
            Dim endDate As Date = Date.Now.AddDays(-1)
            ' A visible, checked single date replaces both ends with that one day.
            If dtReceipts.Checked And dtReceipts.Visible Then
                startDate = dtReceipts.Value.Date
                endDate = startDate
            End If
            If cbCutoffDate.Checked Then
                ' The cutoff can only shorten the range. With an end of the 14th, a cutoff of the
                ' 12th moves the end to the 12th, while a cutoff of the 20th leaves it at the
                ' 14th.
                If Date.Compare(dtCutoffDate.Value.Date, endDate) < 0 Then
                    endDate = dtCutoffDate.Value.Date
                End If
            End If

            ' Returns are loaded before sales. A fetch failure is shown to the user and counted as
            ' a validation error, so nothing is posted from partial data.
            Try
                meadowData.ReturnsData(entity, startDate, endDate)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Meadow Data", MessageBoxButtons.OK)
                meadowData.ValidationErrors.Add(ex.Message)
            Finally
                lblStatus.Text = ""
                lblStatus.Refresh()
            End Try

            Try
                ' Sales are fetched even when returns failed, so both failures can appear together
                ' in the error list.
                meadowData.SalesData(entity, startDate, endDate)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Meadow Data", MessageBoxButtons.OK)
                meadowData.ValidationErrors.Add(ex.Message)
            Finally
                lblStatus.Text = ""
                lblStatus.Refresh()
            End Try

            Try

                ' Receipts are posted only when both loads succeeded.
                If meadowData.ValidationErrors.Count = 0 Then

                    If meadowData.PaymentSummaryList.Count > 0 Then
                        'Process Sales Receipts for each Invoice record from the Meadow data
                        Await ProcessReceipts(startDate, endDate, _authTicketInfo, _qBOnlineHelper)
                    Else
                        ' An empty payment summary list only writes a log line; nothing is posted.
                        LogEntry(logFile, "** No payments to process in the selected date range **", False)
                    End If

                Else
                    ' Errors are joined one per line with a "- " prefix, so errors A and B display
                    ' as "- A", a line break, then "- B".
                    Dim validationError As String = ""
                    For Each errorText In meadowData.ValidationErrors
                        If Not String.IsNullOrEmpty(validationError) Then validationError &= vbLf
                        validationError &= "- " & errorText
                    Next
                    MessageBox.Show("Sales Receipts were not created due the the following validation error(s):" & vbLf & vbLf & validationError, "Validation Error", MessageBoxButtons.OK)
                End If

                ' Logged whether receipts were posted, skipped for having no payments, or blocked
                ' by validation errors.
                LogEntry(logFile, "-- Sales Receipt Processing is completed --", False)

            Catch ex As Exception
                ' An exception from posting is shown with its stack trace and is not rethrown, so
                ' the calling handler still shows its completion message.
                Dim exError As String = "Exception error while processing Sales Receipts." & vbLf & vbLf &
                "Message: " & ex.Message & vbLf & vbLf &
                "Stack Trace: " & ex.StackTrace
                MessageBox.Show(exError, "Exception Error", MessageBoxButtons.OK)
            Finally
                ' Runs on every path except the cutoff jump, clearing the active realm and marking
                ' the form as disconnected.
                lblStatus.Text = ""
                lblStatus.Refresh()
                ActiveQBORealmID = ""
                lblQBFileStatus.ForeColor = Color.Red
                lblQBFileStatus.Text = "Not connected to QuickBooks"
                lblQBFileStatus.Refresh()
            End Try

Exit_Sales:

        End If

    End Function


    ''' <summary>
    ''' Bills counterpart of the receipts handler. Its completion message does not consult
    ''' validation errors.
    ''' </summary>
    Private Async Sub btnProcessBills_Click(sender As Object, e As EventArgs) Handles btnProcessBills.Click
        lblExcelStatus.Text = "Initializing Bills data"
        lblExcelStatus.Refresh()
        meadowData = New MeadowData

        'Set the API Helper for the selected Entity
        MeadowAPI = New MeadowAPI(entity.MeadowAPIClientKey, isMeadowSandbox)

        Await Bills()

        If Not hideGUI Then
            MessageBox.Show("Bills processing is completed", "Processing Complete", MessageBoxButtons.OK)
        End If
        cmbSelectLocation.SelectedIndex = 0
        lblQBFileStatus.ForeColor = Color.Black
        lblQBFileStatus.Text = ""
        lblQBFileStatus.Refresh()
        lblStatus.Text = ""
        lblStatus.Refresh()
        dtCutoffDate.Visible = False
        dtReceipts.Visible = False
        cbSingleDate.Checked = False
        cbCutoffDate.Checked = False
        ResetForm()

    End Sub


End Class
