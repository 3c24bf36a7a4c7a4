' Holds the main form's shared UI logic: the entity selection combo, the per-type processing
' checkboxes, buttons and date pickers, the settings and delete dialogs, and builders for
' QuickBooks Online Payment, CreditMemo and payment-line objects from Intuit.Ipp.Data. Choosing an
' entity in cmbSelectLocation drives SetButtonAndDate for each transaction type. SetButtonAndDate
' compares that type's last-processed date with today to decide whether the type can run. The
' shared initializing flag makes the selection handler return early, so code that rebinds the
' combo raises it before setting SelectedIndex and clears it afterwards. ResetForm loops until
' settings have a data folder, at least one QBO file and one entity, or until the user declines
' and the form closes.
Imports System.IO
Imports System.ComponentModel
Imports System.Web.HttpUtility
Imports System.Xml.Serialization
Imports APIHelper
Imports Core.EntityService.Models
Imports MeadowAPIHelper.Endpoints
Imports QBOnlineHelper
Imports Intuit.Ipp.Data
Imports Intuit.Ipp.Core

Imports MeadowAPIHelper
Imports System.Math

Partial Public Class Main
    Inherits Form
#Region "Cash Movement Transactions"

    ''' <summary>
    ''' Enables Process Selected while at least one of the five type checkboxes is ticked, and
    ''' disables it once none are.
    ''' </summary>
    Private Sub cbProcessTransactions_CheckedChanged(sender As Object, e As EventArgs) Handles _
        cbProcessReceipts.CheckedChanged, cbProcessBills.CheckedChanged, cbProcessVendorCredits.CheckedChanged, _
        cbCashDrop.CheckedChanged, cbInvAdjustment.CheckedChanged
        If cbProcessReceipts.Checked Or cbProcessBills.Checked Or cbProcessVendorCredits.Checked Or cbCashDrop.Checked _
            Or cbInvAdjustment.Checked _
        Then
            btnProcessSelected.Enabled = True
        Else
            btnProcessSelected.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' This handler and the two below it follow one pattern: rebuild meadowData and MeadowAPI from
    ''' the current entity's client key and the sandbox flag, show a completion message unless
    ''' hideGUI is set, then return the combo to index 0 and clear the QB file status label.
    ''' </summary>
    Private Sub btnProcessVendorCredits_Click(sender As Object, e As EventArgs) Handles btnProcessVendorCredits.Click
        meadowData = New MeadowData
        MeadowAPI = New MeadowAPIHelper.MeadowAPI(entity.MeadowAPIClientKey, AppMethodHelper.isMeadowSandbox)
        If Not hideGUI Then
            Dim message As String = "Vendor Credits processing is completed"
            Dim caption As String = "Processing Complete"
            Dim buttons = MessageBoxButtons.OK
            Dim choice As DialogResult = MessageBox.Show(message, caption, buttons)
        End If
        ' Setting index 0 raises cmbSelectLocation_SelectedIndexChanged. When several entries are
        ' listed, that handler clears the type controls through ResetLocation.
        cmbSelectLocation.SelectedIndex = 0
        lblQBFileStatus.ForeColor = Color.Black
        lblQBFileStatus.Text = ""
        lblQBFileStatus.Refresh()
    End Sub

    Private Sub btnCashDrop_Click(sender As Object, e As EventArgs) Handles btnCashDrop.Click
        meadowData = New MeadowData
        MeadowAPI = New MeadowAPIHelper.MeadowAPI(entity.MeadowAPIClientKey, AppMethodHelper.isMeadowSandbox)
        If Not hideGUI Then
            Dim message As String = "Cash movement Journal Entry processing is completed"
            Dim caption As String = "Processing Complete"
            Dim buttons = MessageBoxButtons.OK
            Dim choice As DialogResult = MessageBox.Show(message, caption, buttons)
        End If
        cmbSelectLocation.SelectedIndex = 0
        lblQBFileStatus.ForeColor = Color.Black
        lblQBFileStatus.Text = ""
        lblQBFileStatus.Refresh()
    End Sub

    Private Sub btnInvAdjustment_Click(sender As Object, e As EventArgs) Handles btnInvAdjustment.Click
        meadowData = New MeadowData
        MeadowAPI = New MeadowAPIHelper.MeadowAPI(entity.MeadowAPIClientKey, AppMethodHelper.isMeadowSandbox)
        If Not hideGUI Then
            Dim message As String = "Inventory adjustment Journal Entry processing is completed"
            Dim caption As String = "Processing Complete"
            Dim buttons = MessageBoxButtons.OK
            Dim choice As DialogResult = MessageBox.Show(message, caption, buttons)
        End If
        cmbSelectLocation.SelectedIndex = 0
        lblQBFileStatus.ForeColor = Color.Black
        lblQBFileStatus.Text = ""
        lblQBFileStatus.Refresh()
    End Sub
#End Region

#Region "Common Methods"
    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click, menuFileExit.Click
        Close()
    End Sub

    ''' <summary>
    ''' Closing validates only the controls the user can see and reach, as on Windows; Mono would
    ''' validate every control, hidden ones included.
    ''' </summary>
    Public Overrides Function ValidateChildren() As Boolean
        ' The three flags combine bitwise, so a control is validated only if it is visible,
        ' enabled and selectable at once.
        Return ValidateChildren(ValidationConstraints.Visible Or ValidationConstraints.Enabled Or ValidationConstraints.Selectable)
    End Function

    Private Sub Main_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' meadowData may still be Nothing if no processing handler has created it, and the check
        ' skips Close in that case.
        If meadowData IsNot Nothing Then meadowData.Close()
    End Sub

    ''' <summary>
    ''' Cancelling keeps focus in the box until its trimmed text parses as an Integer, so Validated
    ''' only follows with parseable text; for example " -3 " passes and "1.5" does not.
    ''' </summary>
    Private Sub txtAdjustTime_Validating(sender As Object, e As CancelEventArgs) Handles txtAdjustTime.Validating
        Dim i As Integer
        If Not Integer.TryParse(txtAdjustTime.Text.Trim(), i) Then e.Cancel = True
    End Sub

    Private Sub txtAdjustTime_Validated(sender As Object, e As EventArgs) Handles txtAdjustTime.Validated
        ' CInt does not throw here because the Validating handler has already accepted the trimmed
        ' text.
        adjustLocalTime = CInt(txtAdjustTime.Text.Trim())
    End Sub

    ''' <summary>
    ''' Single-date mode and cutoff mode exclude each other, so ticking this box hides the cutoff
    ''' controls and unticks cbCutoffDate. The receipts picker always appears; the other pickers
    ''' appear only for types whose processing flag is set.
    ''' </summary>
    Private Sub cbSingleDate_CheckedChanged(sender As Object, e As EventArgs) Handles cbSingleDate.CheckedChanged
        If cbSingleDate.Checked Then
            lblCutoffDate.Visible = False
            dtCutoffDate.Visible = False
            cbCutoffDate.Checked = False
            dtReceipts.Visible = True
            dtBills.Visible = processingBills
            dtVendorCredits.Visible = processingVendorCredits
            dtCashDrop.Visible = processingCashDrop
            dtInvAdjustment.Visible = processingInvAdjustment
        Else
            dtReceipts.Visible = False
            dtBills.Visible = False
            dtVendorCredits.Visible = False
            dtCashDrop.Visible = False
            dtInvAdjustment.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' When single-date mode was on, unticking it here runs cbSingleDate_CheckedChanged, which
    ''' hides every per-type picker. The receipts and bills pickers are also hidden directly.
    ''' </summary>
    Private Sub cbCutoffDate_CheckedChanged(sender As Object, e As EventArgs) Handles cbCutoffDate.CheckedChanged
        If cbCutoffDate.Checked Then
            lblCutoffDate.Visible = True
            dtCutoffDate.Visible = True
            cbSingleDate.Checked = False
            dtReceipts.Visible = False
            dtBills.Visible = False
        Else
            lblCutoffDate.Visible = False
            dtCutoffDate.Visible = False
        End If
    End Sub

    Private Sub dtCutoffDate_Validating(sender As Object, e As CancelEventArgs) Handles dtCutoffDate.Validating
        Dim cutoffDate As DateTime = dtCutoffDate.Value.Date

        ' Only the dates are compared, so any time today is rejected and yesterday is the latest
        ' cutoff allowed.
        If cutoffDate >= DateTime.Now.Date Then
            MessageBox.Show("The Cutoff Date cannot be the current date or a future date.", "Invalid Cutoff Date", _
                            MessageBoxButtons.OK)
            e.Cancel = True
        End If
    End Sub

    Private Sub cmbSelectLocation_SelectedIndexChanged(sender As Object, e As EventArgs) _
        Handles cmbSelectLocation.SelectedIndexChanged
        ' Returns early while initializing. Otherwise the index chooses between clearing
        ' everything for the placeholder and loading the chosen entity's state.
        If Not initializing Then
            Text = My.Application.Info.Title
            ' Index 0 counts as the placeholder only when more than one item is listed. With a
            ' single entity there is no placeholder, so index 0 is a real entity and falls through
            ' to the Else branch.
            If cmbSelectLocation.SelectedIndex <= 0 And cmbSelectLocation.Items.Count > 1 Then
                ResetLocation()
            Else
                ' The placeholder also reaches this branch when it is the only item, which happens
                ' when no entities are configured; Disconnect then stays hidden.
                If Not cmbSelectLocation.Text = "<Select Entity>" Then
                    Text &= " (" & cmbSelectLocation.Text & ")"
                    btnDisconnectQBO.Visible = True
                Else
                    btnDisconnectQBO.Visible = False
                End If
                ' entity starts as a blank MeadowEntity, so the SetButtonAndDate calls below still
                ' get an object when the selected Id matches zero settings entries, or several.
                entity = New MeadowEntity
                Dim entitySelect =
                        From x As MeadowEntity In appSettings.MeadowEntitySettings _
                        Where x.Id = CType(cmbSelectLocation.SelectedItem, MeadowEntity).Id
                If entitySelect.Count = 1 Then
                    entity = entitySelect.Single
                End If

                cbSingleDate.Visible = True
                lblSingleDate.Visible = True

                ' Receipts passes no flag, so processimplemented defaults to True and its controls
                ' are always updated.
                SetButtonAndDate(lblReceiptsProcessed, btnProcessReceipts, cbProcessReceipts, entity.ReceiptLastProcessed,
                                 dtReceipts)
                SetButtonAndDate(lblBillsProcessed, btnProcessBills, cbProcessBills, entity.BillLastProcessed, dtBills, processingBills)
                SetButtonAndDate(lblVendorCreditsProcessed, btnProcessVendorCredits, cbProcessVendorCredits,
                                 entity.BillCreditLastProcessed, dtVendorCredits, processingVendorCredits)
                SetButtonAndDate(lblDropProcessed, btnCashDrop, cbCashDrop, entity.DropLastProcessed, dtCashDrop, processingCashDrop)
                SetButtonAndDate(lblInvAdjustmentProcessed, btnInvAdjustment, cbInvAdjustment, entity.InvAdjustLastProcessed,
                                 dtInvAdjustment, processingInvAdjustment)
                ' Process Selected appears when any of the four optional types is implemented. It
                ' starts unticked and disabled until cbProcessTransactions_CheckedChanged enables
                ' it.
                If processingBills Or processingVendorCredits Or
                   processingCashDrop Or processingInvAdjustment Then
                    cbProcessSelected.Visible = True
                    cbProcessSelected.Checked = False
                    btnProcessSelected.Visible = True
                    btnProcessSelected.Enabled = False
                Else
                    cbProcessReceipts.Visible = False
                End If
                SelectedLocation = cmbSelectLocation.Text
                ' A PartialEntityData of Nothing counts as incomplete, just as True does.
                ' Declining rebuilds the list and selects index 0; accepting opens the settings
                ' dialog for this entity.
                If Not CType(cmbSelectLocation.SelectedItem, MeadowEntity).PartialEntityData.HasValue _
                    OrElse CType(cmbSelectLocation.SelectedItem, MeadowEntity).PartialEntityData Then
                    Dim dResult As DialogResult = _
                            MessageBox.Show( _
                                            "Settings information for " & CType(cmbSelectLocation.SelectedItem, MeadowEntity).EntityName & _
                                            " is incomplete." & vbLf & vbLf & " Do you want to complete the setup?",
                                            "Incomplete Setup", MessageBoxButtons.YesNo)
                    If dResult = DialogResult.No Then
                        ' initializing is raised so that setting SelectedIndex below does not
                        ' re-enter this handler.
                        initializing = True
                        SetupLocationSelection()
                        If cmbSelectLocation.Items.Count > 0 Then
                            cmbSelectLocation.SelectedIndex = 0
                        Else
                            cmbSelectLocation.SelectedIndex = -1
                        End If
                        initializing = False
                        Exit Sub
                    End If
                    Dim frm As New AppSettingsTree


                    frm.LoadSettings(SelectedLocation, True)
                    frm.ShowDialog()

                    ' Settings are reloaded and the combo rebuilt only when a common data folder
                    ' is configured after the dialog closes.
                    If Not String.IsNullOrEmpty(My.Settings.CommonDataFolder) Then
                        appSettings = New AppSettings(My.Settings.CommonDataFolder)
                        initializing = True
                        SetupLocationSelection()
                        If cmbSelectLocation.Items.Count > 0 Then
                            cmbSelectLocation.SelectedIndex = 0
                        Else
                            cmbSelectLocation.SelectedIndex = -1
                        End If
                        initializing = False
                    End If

                    ' Both incomplete-setup paths exit before the picker reset that follows.
                    Exit Sub
                End If
            End If
        End If
        ' After a normal selection, or while initializing, single-date mode is turned off and
        ' every per-type picker is hidden, so each selection starts with no date override.
        cbSingleDate.Checked = False
        dtReceipts.Visible = False
        dtBills.Visible = False
        dtVendorCredits.Visible = False
        dtCashDrop.Visible = False
        dtInvAdjustment.Visible = False
    End Sub

    ''' <summary>
    ''' Blanks every per-type label and hides and disables all type controls, Process Selected and
    ''' Disconnect. It runs for the placeholder selection and after a disconnect.
    ''' </summary>
    Private Sub ResetLocation()
        lblReceiptsProcessed.Text = ""
        lblBillsProcessed.Text = ""
        lblVendorCreditsProcessed.Text = ""
        lblDropProcessed.Text = ""
        lblInvAdjustmentProcessed.Text = ""
        SelectedLocation = ""
        cbSingleDate.Visible = False
        lblSingleDate.Visible = False
        cbProcessReceipts.Checked = False
        btnProcessReceipts.Enabled = False
        cbProcessReceipts.Visible = False
        cbProcessBills.Checked = False
        btnProcessBills.Enabled = False
        cbProcessBills.Visible = False
        cbProcessVendorCredits.Checked = False
        btnProcessVendorCredits.Enabled = False
        cbProcessVendorCredits.Visible = False
        cbCashDrop.Checked = False
        btnCashDrop.Enabled = False
        cbCashDrop.Visible = False
        cbInvAdjustment.Checked = False
        btnInvAdjustment.Enabled = False
        cbInvAdjustment.Visible = False
        cbProcessSelected.Visible = False
        cbProcessSelected.Checked = False
        btnProcessSelected.Visible = False
        btnProcessSelected.Enabled = False
        btnDisconnectQBO.Visible = False
    End Sub

    Private Sub btnDisconnectQBO_Click(sender As Object, e As EventArgs) Handles btnDisconnectQBO.Click
        ' The selected entity's realm ID is matched against QBPathOrRealm in the stored QBO file
        ' list.
        Dim entitySelectQBO = CType(cmbSelectLocation.SelectedItem, MeadowEntity).QBRealmID
        qboFileInfoList = appSettings.QBOFileInfoList


        Dim qboFileSelect =
                From x As QBFileInfo In qboFileInfoList _
                Where x.QBPathOrRealm = entitySelectQBO
        ' With exactly one match, the stored refresh token and auth ticket are blanked and the
        ' settings are saved to the XML settings file. With zero or several matches, settings are
        ' left untouched and only the controls are reset.
        If qboFileSelect.Count = 1 Then
            Try
                qboFileSelect.Single.RefreshToken = String.Empty
                qboFileSelect.Single.AuthTicket = String.Empty
                appSettings.QBOFileInfoList = qboFileInfoList
                appSettings.Save(strXMLAppSettingsFullFileName)
            Catch ex As Exception
                Dim strMessage As String = "There was an error accessing QuickBooks Online " & vbLf & vbLf & ex.Message
                If ex.InnerException IsNot Nothing _
                    AndAlso Not String.IsNullOrEmpty(ex.InnerException.Message) _
                Then
                    strMessage &= vbLf & vbLf & "Inner Exception: " & ex.InnerException.Message
                End If
                MessageBox.Show(strMessage, "File Selection", MessageBoxButtons.OK)
                ' On failure the message includes any inner exception text and QBORealmID is
                ' cleared. Finally resets the controls whether or not the save succeeded.
                QBORealmID = ""
            Finally
                ResetLocation()
            End Try
        Else
            ResetLocation()
        End If
    End Sub

    ''' <summary>
    ''' Each picker change recomputes its type's button state. A checked picker lets the type run
    ''' even when its last-processed date is recent; see SetButtonAndDate.
    ''' </summary>
    Private Sub dtReceipts_ValueChanged(sender As Object, e As EventArgs) Handles dtReceipts.ValueChanged
        SetButtonAndDate(lblReceiptsProcessed, btnProcessReceipts, cbProcessReceipts, entity.ReceiptLastProcessed,
                         dtReceipts)
    End Sub

    Private Sub dtBills_ValueChanged(sender As Object, e As EventArgs) Handles dtBills.ValueChanged
        SetButtonAndDate(lblBillsProcessed, btnProcessBills, cbProcessBills, entity.BillLastProcessed, dtBills,
                         processingBills)
    End Sub

    Private Sub dtVendorCredits_ValueChanged(sender As Object, e As EventArgs) Handles dtVendorCredits.ValueChanged
        SetButtonAndDate(lblVendorCreditsProcessed, btnProcessVendorCredits, cbProcessVendorCredits,
                         entity.BillCreditLastProcessed, dtVendorCredits, processingVendorCredits)
    End Sub

    Private Sub dtCashDrop_ValueChanged(sender As Object, e As EventArgs) Handles dtCashDrop.ValueChanged
        SetButtonAndDate(lblDropProcessed, btnCashDrop, cbCashDrop, entity.DropLastProcessed, dtCashDrop, processingCashDrop)
    End Sub

    Private Sub dtInvAdjustment_ValueChanged(sender As Object, e As EventArgs) Handles dtInvAdjustment.ValueChanged
        SetButtonAndDate(lblInvAdjustmentProcessed, btnInvAdjustment, cbInvAdjustment, entity.InvAdjustLastProcessed,
                         dtInvAdjustment, processingInvAdjustment)
    End Sub

    ''' <summary>
    ''' Rebuilds the title and clears the status labels and pickers, then makes sure settings are
    ''' complete before it populates the entity combo.
    ''' </summary>
    Private Sub ResetForm()
        Text = "Meadow to QuickBooks Desktop Connector"
        If Not String.IsNullOrEmpty(SelectedLocation) Then Text &= " (" & SelectedLocation & ")"
        Text &= demoText
        lblStatus.Text = ""
        lblReceiptsProcessed.Text = ""
        lblBillsProcessed.Text = ""
        lblDropProcessed.Text = ""
        dtReceipts.Checked = False
        dtBills.Checked = False
        dtVendorCredits.Checked = False
        dtCashDrop.Checked = False
        dtInvAdjustment.Checked = False
        cbSingleDate.Checked = False
        dtReceipts.Visible = False
        dtBills.Visible = False
        dtVendorCredits.Visible = False
        dtCashDrop.Visible = False
        dtInvAdjustment.Visible = False
        btnDisconnectQBO.Visible = False

        lblExcelStatus.ForeColor = Color.Black
        lblExcelStatus.Text = ""
        lblExcelStatus.Refresh()

        ' Keeps the cutoff picker strictly before today, matching dtCutoffDate_Validating; a value
        ' of today or later is moved back one day.
        If Not dtCutoffDate.Value.Date < DateTime.Now.Date Then _
            dtCutoffDate.Value = DateTime.Now.AddDays(-1)

        Try
            Dim complete As Boolean = False
            ' Each pass either offers the settings dialog or, when the folder, QBO files and
            ' entities are all present, reloads settings, creates folders and ends the loop.
            ' Answering No closes the form and leaves the loop.
            While Not complete
                If String.IsNullOrEmpty(My.Settings.CommonDataFolder) _
                    Or appSettings.QBOFileInfoList.Count = 0 _
                    Or appSettings.MeadowEntitySettings.Count = 0 _
                Then
                    Dim dResult As DialogResult = _
                                                 MessageBox.Show( _
                                                                 "The setup process is incomplete. Do you want to complete the setup?",
                                                                 "Incomplete Setup", MessageBoxButtons.YesNo)
                    If dResult = DialogResult.No Then
                        Close()
                        Exit While
                    End If

                    Dim frm As New AppSettingsTree
                    Dim inCommonDatafolder = False

                    If Not String.IsNullOrEmpty(My.Settings.CommonDataFolder) Then inCommonDatafolder = True
                    ' The dialog is told whether a common data folder already exists.
                    frm.LoadSettings(SelectedLocation, inCommonDatafolder)
                    frm.ShowDialog()

                    If Not String.IsNullOrEmpty(My.Settings.CommonDataFolder) Then
                        appSettings = New AppSettings(My.Settings.CommonDataFolder)
                        EstablishFoldersAndFiles()
                    End If

                Else
                    appSettings = New AppSettings(My.Settings.CommonDataFolder)
                    EstablishFoldersAndFiles()

                    complete = True
                End If
            End While

            SetupLocationSelection()
            ResizeObjects()
        Catch ex As Exception
            MessageBox.Show("Error in ResetForm:" & vbLf & vbLf & ex.Message, "ResetForm Error",
                            MessageBoxButtons.OK)
            Close()
        End Try
    End Sub

    Private Sub ResizeObjects()
        ' Integer division centres the panel horizontally; for example, client width 800 and panel
        ' width 301 give Left = 400 - 150 = 250.
        panSelection.Left = (ClientSize.Width \ 2) - (panSelection.Width \ 2)
    End Sub

    ''' <summary>
    ''' Lets the user pick a .log or .xlsx file under logFolder and opens it with its associated
    ''' program through Process.Start. Any exception is shown together with its stack trace.
    ''' </summary>
    Private Shared Sub ViewLogs()
        Dim openFileDialog1 As New OpenFileDialog
        Try
            openFileDialog1.AddExtension = True
            openFileDialog1.AddExtension = True
            openFileDialog1.InitialDirectory = logFolder
            ' Each filter entry pairs a label with semicolon-separated patterns. The first entry
            ' is the default, and the last entry narrows the list to names containing "Error".
            openFileDialog1.Filter =
                "All Logs and Summaries|*.log; *.xlsx|All Logs|*.log|All Summaries|*.xlsx|Error Logs and Summaries|*Error*.log; *Error*.xlsx"
            Dim result As DialogResult = openFileDialog1.ShowDialog() 'show file

            If result = DialogResult.OK Then
                If openFileDialog1.CheckFileExists = True And openFileDialog1.CheckPathExists = True Then _
                    Process.Start((openFileDialog1.FileName))
            End If
        Catch exLog As Exception
            MessageBox.Show(
                "Exception when attempting to access the Log files" & vbLf & vbLf & "Message: " & exLog.Message _
                & vbLf & vbLf _
                & "Stack Trace: " & exLog.StackTrace.ToString, "Log FIles Error",
                MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the settings dialog for compName, then reloads settings from appFolder and recreates
    ''' folders. The combo is rebound with initializing raised, so index 0 is set without running
    ''' the selection handler, and ResetForm runs last.
    ''' </summary>
    Private Sub CallAppSettingsTreeForm(ByVal compName As String)
        Dim frm As New AppSettingsTree

        frm.LoadSettings(compName, True)
        lblStatus.Text = ""
        lblStatus.Refresh()

        frm.ShowDialog()

        appSettings = New AppSettings(appFolder)
        EstablishFoldersAndFiles()
        initializing = True
        SetupLocationSelection()
        If cmbSelectLocation.Items.Count > 0 Then
            cmbSelectLocation.SelectedIndex = 0
        Else
            cmbSelectLocation.SelectedIndex = -1
        End If
        initializing = False
        ResetForm()
    End Sub

    Private Sub CallDeleteTransactionsForm(ByVal compName As String)
        Dim frm As New DeleteTransactions

        frm.LoadSettings()
        lblStatus.Text = ""
        lblStatus.Refresh()

        Try
            frm.ShowDialog()
        Catch ex As Exception
            'problem disposing of DeleteTransactions Form
        End Try
        ' The form is reset even when the dialog threw.
        ResetForm()
    End Sub

    ''' <summary>
    ''' Rebuilds entityList from settings and binds it to the combo. A "&lt;Select Entity&gt;"
    ''' placeholder goes first unless exactly one entity exists, so a lone entity is selected
    ''' directly; with no entities the placeholder is the only item.
    ''' </summary>
    Private Sub SetupLocationSelection()
        entityList = New List(Of MeadowEntity)
        ' The combo is unbound with initializing raised, so clearing DataSource does not run the
        ' selection handler. The caller's value is then restored, which means the binding and
        ' SelectedIndex below do run the handler unless the caller had raised the flag.
        Dim hold As Boolean = initializing

        initializing = True
        cmbSelectLocation.DataSource = Nothing
        cmbSelectLocation.DataBindings.Clear()
        initializing = hold

        If Not appSettings.MeadowEntitySettings Is Nothing Then
            For Each entity As MeadowEntity In appSettings.MeadowEntitySettings
                entityList.Add(entity)
            Next
        End If

        If Not entityList.Count = 1 Then
            Dim entity As New MeadowEntity
            entity.EntityName = "<Select Entity>"
            entityList.Insert(0, entity)
        End If

        ' EntityName serves as both display text and value, while the selection handler reads
        ' SelectedItem itself.
        cmbSelectLocation.DisplayMember = "EntityName"
        cmbSelectLocation.ValueMember = "EntityName"

        cmbSelectLocation.DataSource = entityList
        cmbSelectLocation.SelectedIndex = 0
        If entityList.Count = 1 Then
            Dim entitySelectQBO = CType(cmbSelectLocation.SelectedItem, MeadowEntity)

            ' With a single entity, its QBO file is matched by its realm.
            ' Anything other than exactly one match shows an error and hides Disconnect.
            Dim qboFileSelect =
                    From x As QBFileInfo In appSettings.QBOFileInfoList _
                    Where x.QBPathOrRealm = entitySelectQBO.QBRealmID
            If qboFileSelect.Count = 1 Then
                lblStatus.Text = ""
                btnDisconnectQBO.Visible = True
            Else
                lblStatus.Text = ""
                btnDisconnectQBO.Visible = False
                MessageBox.Show(
                    "Error looking up QBO file informtion." & vbLf & vbLf & "Verify QBO File and Entity settings.",
                    "QBO Error", MessageBoxButtons.OK)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows lastProcessed as a short date and decides whether the type's button and checkbox are
    ''' available. Both are off while the placeholder is selected among several items. Both are also
    ''' off when lastProcessed plus one day reaches today and the picker is unchecked; for example,
    ''' if today is day D, a lastProcessed of D-1 gives D &gt;= D and disables, while D-2 enables.
    ''' When processimplemented is False nothing is changed.
    ''' </summary>
    Private Sub SetButtonAndDate(ByRef lblProcessed As Label, btnProcess As Button, cbProcess As CheckBox,
                                 lastProcessed As DateTime, dtDate As DateTimePicker,
                                 Optional ByVal processimplemented As Boolean = True)
        If processimplemented Then
            lblProcessed.Text = lastProcessed.ToShortDateString
            ' Every call unticks the checkbox, so changing a picker clears any earlier selection
            ' of that type.
            cbProcess.Checked = False
            If cmbSelectLocation.Items.Count > 1 And (cmbSelectLocation.SelectedIndex < 1) Then
                btnProcess.Enabled = False
                cbProcess.Visible = False
            Else
                If lastProcessed.AddDays(1) >= DateTime.Now.Date _
                    And dtDate.Checked = False _
                Then
                    btnProcess.Enabled = False
                    cbProcess.Visible = False
                Else
                    btnProcess.Enabled = True
                    cbProcess.Visible = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds amount to the entry whose MeadowValue equals currGroup, or appends a new entry when
    ''' there is none. The list is changed in place and also returned. For example, {A: 10} with
    ''' currGroup A and amount 5 gives {A: 15}, and currGroup B gives {A: 10, B: 5}.
    ''' </summary>
    Private Shared Function UpdateDiscountsReturnsList(itemList As List(Of MeadowXref), currGroup As String,
                                                amount As Decimal) As List(Of MeadowXref)
        Dim itemListSelect = From IDCurrGroup In itemList _
                             Where IDCurrGroup.MeadowValue = currGroup
        ' If two entries already share currGroup, Count is not 1, so another entry is appended
        ' rather than one updated.
        If itemListSelect.Count = 1 Then
            Dim itemTotals = itemListSelect.Single
            With itemTotals
                .Amount += amount
            End With
        Else
            Dim itemTotals As New MeadowXref
            itemTotals.MeadowValue = currGroup
            itemTotals.Amount = amount
            itemList.Add(itemTotals)

        End If
        Return itemList
    End Function

    ''' <summary>
    ''' Builds a Payment for one customer that applies the whole rounded amount to a single invoice.
    ''' The deposit account and payment method come from paymentXref, and the date is taken without
    ''' its time part.
    ''' </summary>
    Private Function CreatePayment(invoiceId As String, CustRefId As String, paymentXref As PaymentXref,
                                   txnDate As Date, amount As Double) As Payment
        Dim obj As New Payment
        Dim customerRef As ReferenceType = New ReferenceType
        customerRef.Value = CustRefId
        obj.CustomerRef = customerRef
        Dim depositAccount As ReferenceType = New ReferenceType
        depositAccount.Value = paymentXref.QBDepositAccountListID
        obj.DepositToAccountRef = depositAccount
        obj.TxnDate = txnDate.Date
        obj.TxnDateSpecified = True
        Dim paymentMethod As ReferenceType = New ReferenceType
        paymentMethod.Value = paymentXref.QBPaymentMethodListID
        obj.PaymentMethodRef = paymentMethod
        ' The reference is "Meadow " plus the Meadow value, trimmed and cut to 21 characters; for
        ' example "Meadow GiftCardRedemption" (25 characters) becomes "Meadow GiftCardRedemp".
        Dim refNumber As String = "Meadow " & paymentXref.MeadowValue
        refNumber = refNumber.Trim
        If refNumber.Length > 21 Then refNumber = refNumber.Substring(0, 21)
        obj.PaymentRefNum = refNumber
        ' Math.Round without a mode rounds halves to even, so 2.125 becomes 2.12. The header total
        ' and the single line use the same rounded value, so they agree.
        obj.TotalAmt = CDec(Math.Round(amount, 2))
        obj.TotalAmtSpecified = True

        Dim lineList As New List(Of Intuit.Ipp.Data.Line)
        Dim obj0 As Intuit.Ipp.Data.Line = CreateTxnPaymentLine(invoiceId, CDec(Math.Round(amount, 2)))
        lineList.Add(obj0)

        obj.Line = lineList.ToArray

        Return obj
    End Function

    ''' <summary>
    ''' Builds a credit memo with two sales lines of opposite sign: -amount on the offset item and
    ''' +amount on the payment item, so the memo nets to zero. For example, amount 12.5 gives lines
    ''' of -12.50 and 12.50, and both descriptions name the invoice number, its date and the Meadow
    ''' payment type.
    ''' </summary>
    Private Function CreateCreditMemo(invoice As Invoice, paymentXref As PaymentXref, CustRefId As String,
                                      txnDate As Date, amount As Double, classRefIDTxnLine As String,
                                      qbClassID As String) _
        As CreditMemo
        Dim obj As New CreditMemo
        Dim arr As New List(Of Intuit.Ipp.Data.Line)
        Dim obj0 As Intuit.Ipp.Data.Line

        Dim customerRef As ReferenceType = New ReferenceType
        customerRef.Value = CustRefId
        obj.CustomerRef = customerRef
        ' The header ClassRef is set only when per-transaction class tracking is on and qbClassID
        ' is non-empty. Both lines are passed classRefIDTxnLine independently of this.
        If classTrackingPerTxn Then
            If Not String.IsNullOrEmpty(qbClassID) Then
                Dim classRefName As ReferenceType = New ReferenceType
                classRefName.Value = qbClassID
                obj.ClassRef = classRefName
            End If
        End If
        obj.TxnDate = txnDate
        obj.TxnDateSpecified = True

        obj0 = CreateTxnSalesItemLine(paymentXref.QBCMPaymentOffsetListID, CDec(Math.Round(-amount, 2)), classRefIDTxnLine, 0,
                                      "Adjustment For Invoice " & invoice.DocNumber & " (" &
                                      invoice.TxnDate.ToShortDateString _
                                      & ") negative Meadow payment type '" & paymentXref.MeadowValue & "' receipts")

        arr.Add(obj0)

        obj0 = CreateTxnSalesItemLine(paymentXref.QBCMPaymentItemListID, CDec(Math.Round(amount, 2)), classRefIDTxnLine, 0,
                                      "Adjustment For Invoice " & invoice.DocNumber & " (" &
                                      invoice.TxnDate.ToShortDateString _
                                      & ") negative Meadow payment type '" & paymentXref.MeadowValue & "' receipts")
        arr.Add(obj0)

        obj.Line = arr.ToArray()

        Return obj
    End Function

    ''' <summary>
    ''' Builds one PaymentLineDetail line for amount, linked to the invoice with Id invoiceId. The
    ''' link type is the Invoice enum member's name, and this link is what ties the payment to that
    ''' invoice.
    ''' </summary>
    Private Shared Function CreateTxnPaymentLine(invoiceId As String, amount As Decimal) As Intuit.Ipp.Data.Line
        Dim txnLine As New Intuit.Ipp.Data.Line
        txnLine.DetailType = LineDetailTypeEnum.PaymentLineDetail
        txnLine.DetailTypeSpecified = True
        Dim itemDetail As New PaymentLineDetail
        txnLine.AnyIntuitObject = itemDetail
        txnLine.AmountSpecified = True
        txnLine.Amount = amount
        Dim linkedTxnList As New List(Of LinkedTxn)

        Dim oLinkedTxn As New Intuit.Ipp.Data.LinkedTxn
        oLinkedTxn.TxnId = invoiceId
        oLinkedTxn.TxnType = TxnTypeEnum.Invoice.ToString

        linkedTxnList.Add(oLinkedTxn)

        txnLine.LinkedTxn = linkedTxnList.ToArray
        Return txnLine
    End Function

#End Region

End Class
