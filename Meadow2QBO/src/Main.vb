' Runs the start-up checks for the main window and then lets the user open settings, delete
' transactions, view logs and choose which document types to process. Main_Load works in a fixed
' order: it enforces TLS 1.2, upgrades saved settings, reads command-line switches, prepares
' folders and appSettings, then loops on the product login until it succeeds or the form closes.
' Only after a good login does it check for updates, prune old logs, fetch the QBO connection and
' show the processing controls. The other handlers reuse the state that Main_Load leaves behind,
' such as SelectedLocation, releaseNotesURL and logFolder.
Imports QBOnlineHelper
Imports Intuit.Ipp.Data
Imports System.IO
Imports System.Net
Imports APIHelper

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Created fresh in Main_Load, so each run starts with no collected processing errors.
    ''' </summary>
    Dim errorList As List(Of CommonClass.ErrorItem)
    Dim errorSpreadsheet As String
    Dim dbErrMessage As String
    ''' <summary>
    ''' Cleared to an empty string in Main_Load and passed as-is to the settings tree and delete
    ''' transactions forms.
    ''' </summary>
    Dim SelectedLocation As String
    Dim entityList As List(Of AppClassHelper.MeadowEntity)
    Dim entity As AppClassHelper.MeadowEntity
    Dim SettingsList As List(Of CommonClass.ConfigItem)
    Dim hideGUI As Boolean
    Dim installing As Boolean
    Dim isTestMode As Boolean
    Dim acsiLogin As CheckinClass.ACSILoginResponse
    Dim demoText As String
    ''' <summary>
    ''' Left False after start-up so that the check-in information is fetched later.
    ''' </summary>
    Dim checkedIn As Boolean
    Dim meadowData As MeadowData
    ' Class Tracking variables
    Dim companyPreferences As Preferences
    Dim classTrackingEnabled As Boolean
    Dim classTrackingPerTxn As Boolean
    Dim classTrackingPerLine As Boolean
    Dim classID As String
    ' Department Tracking variables
    Dim departmentTrackingEnabled As Boolean
    Dim departmentLabel As String
    Dim departmentID As String
    Dim initializing As Boolean
    ''' <summary>
    ''' Shared scratch text for the login failure message; it is built, possibly replaced for code
    ''' 801, then logged and shown.
    ''' </summary>
    Dim msg As String

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Builds the designer controls first, so every control that Main_Load touches already exists
    ''' when the Load event fires.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Any exception thrown during start-up goes to the single Catch at the end, which logs it and
    ''' closes the form. This includes a SettingsVersion that New Version cannot parse.
    ''' </summary>
    Private Sub Main_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Ensure the current thread can Read from QBO
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        ' When the stored SettingsVersion is lower than the running version, Upgrade copies
        ' settings from the earlier install. The new version is then stamped and saved so the copy
        ' happens only once per version.
        Try
            'Set Error Handling for QBO
            CCRErrorMode.SetError()

            'Copy program settings from previous version if setting is found
            If New Version(My.Settings.SettingsVersion) < My.Application.Info.Version Then
                My.Settings.Upgrade()
                My.Settings.SettingsVersion = My.Application.Info.Version.ToString()
                My.Settings.Save()
            End If

            'Check for Command Line Arguments
            Dim arg As String
            ' Switches are matched case-insensitively through ToUpper, so "hide" and "HIDE" both
            ' set hideGUI. Unknown arguments are ignored, and a repeated switch just sets the same
            ' flag again.
            For Each arg In My.Application.CommandLineArgs
                Select Case arg.ToUpper
                    Case "HIDE"
                        hideGUI = True
                    Case "TESTAPI"
                        isTestWebAPI = True
                    Case "SANDBOX"
                        isQBOSandbox = True
                    Case "MEADOWSANDBOX"
                        isMeadowSandbox = True
                    Case "TESTMODE"
                        isTestMode = True
                    Case "INSTALLING"
                        installing = True
                    Case "ADJUSTTIME"
                        lblAdjustTime.Visible = True
                        lblAdjustTimeNote.Visible = True
                        txtAdjustTime.Visible = True
                        ' Only the ADJUSTTIME switch shows the adjust-time controls and sets the
                        ' text to 1. Without it, adjustLocalTime takes whatever text the designer
                        ' gave the box, trimmed.
                        txtAdjustTime.Text = 1
                End Select
            Next

            'Set AdjustLocalTime value from txtAdjustTime.Text
            adjustLocalTime = txtAdjustTime.Text.Trim

            'Set the path to the Configurations and Logs folder
            EstablishFoldersAndFiles()

            'Initialize the Error List
            errorList = New List(Of CommonClass.ErrorItem)

            'Clear the Active QBO Realm ID
            ActiveQBORealmID = ""

            'Clear Selected Location
            SelectedLocation = ""

            'Get the Application Settings
            appSettings = New AppClassHelper.AppSettings(appFolder)

            'CHANGE 1.2.2: Call ACSI Login API Method if username or encrypted password do not exist
            Dim loginAPIComplete As Boolean
            Dim loginAPIResult As DialogResult

            'Call the ACSI Login API Method
            loginAPIComplete = False
            ' The login form appears only when the user name or the encrypted password is empty.
            ' Both tests run because Or does not short-circuit.
            While loginAPIComplete = False
                If String.IsNullOrEmpty(My.Settings.ACSIUserName) Or String.IsNullOrEmpty(My.Settings.ACSIEncryptedPassword) Then
                    ' CHANGE 1.3.0: Set a password for ProductLogin
                    Dim productLogOnForm As New ProductLogin
                    productLogOnForm.LoadProductLogin()
                    loginAPIResult = DialogResult.Retry
                    ' The login dialog is shown again while it returns Retry. Cancel closes the
                    ' main form before any login call is made.
                    While loginAPIResult = DialogResult.Retry
                        loginAPIResult = productLogOnForm.ShowDialog()
                    End While
                    If loginAPIResult = Windows.Forms.DialogResult.Cancel Then
                        Me.Close()
                        Exit Sub
                    End If
                End If

                ' The saved user name and encrypted password are sent with product code "57". The
                ' result decides whether the loop ends or the form closes.
                acsiLogin = CheckinModule.ACSIProductLogin(My.Settings.ACSIUserName, My.Settings.ACSIEncryptedPassword, "57", False, isTestWebAPI, "https://licensing.example")

                'Create a Demo Expiration message if the product is a Demo
                demoText = ""
                ' A kill date takes priority over a remaining count. A demo with a kill date shows
                ' " (Trial Expires <date>)" even when CountRemaining also has a value. A demo with
                ' neither shows " (Trial)".
                If acsiLogin.IsDemo Then
                    If acsiLogin.KillDate.HasValue Then
                        demoText = " (Trial Expires " + acsiLogin.KillDate.Value.ToShortDateString + ")"
                    ElseIf acsiLogin.CountRemaining.HasValue Then
                        demoText = " (Trial Count Remaining: " + acsiLogin.CountRemaining.Value.ToString + ")"
                    Else
                        demoText = " (Trial)"
                    End If
                End If

                ' Only code 0 ends the loop. Every other code either restarts it through the 601
                ' re-entry path or closes the form.
                If acsiLogin.Code = 0 Then
                    loginAPIComplete = True
                Else
                    'Write log entry for the login failure
                    CommonMethod.LogEntry(logFile, "Product Verification Login failed.", False)
                    CommonMethod.LogEntry(logFile, "Error Code: " + acsiLogin.Code.ToString + "  Error Message: " + acsiLogin.Message, False)
                    msg = "Product Verification failed." + vbLf + vbLf +
                        "Error Code: " + acsiLogin.Code.ToString + vbLf + vbLf +
                        "Error Message: " + acsiLogin.Message

                    'If the user entered an incorrect password - offer to re-enter the password.  
                    If acsiLogin.Code = 601 Then
                        ' For code 601 with the GUI shown, answering Yes clears and saves the
                        ' stored credentials. Continue While then reopens the login form.
                        ' Answering No, or running hidden, falls through to the close below.
                        If Not hideGUI Then
                            If MessageBox.Show(msg + vbLf + vbLf +
                               "Re-enter login credentials?", "Product Verification", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                                My.Settings.ACSIUserName = ""
                                My.Settings.ACSIEncryptedPassword = ""
                                My.Settings.Save()
                                Continue While
                            End If
                        End If
                    ElseIf acsiLogin.Code = 801 Then
                        ' Code 801 replaces the message with the expiry text only when the GUI is
                        ' shown. In hidden mode the log keeps the original code and message text.
                        If Not hideGUI Then
                            msg = "Your License has expired." + vbLf + vbLf + "Please contact Lanmevex to renew your License."
                        End If
                    End If

                    ' Every login failure that reaches here is logged, shown unless hidden, and
                    ' closes the form, so nothing after the loop runs without a successful login.
                    CommonMethod.LogEntry(logFile, msg, False)
                    If Not hideGUI Then
                        MessageBox.Show(msg, "Verification Error", MessageBoxButtons.OK)
                    End If
                    Me.Close()
                    Exit Sub
                End If
            End While

            'Set the Release Notes URL to the ReleaseNotesURL passed by the Login API
            If String.IsNullOrEmpty(acsiLogin.ReleaseNotesURL) Then
                ' With no release notes URL, the Help menu item named "HelpReleaseNoteMenuItem" is
                ' hidden. This keeps the click handler from ever running with an empty URL.
                For Each di As ToolStripDropDownItem In HelpToolStripMenuItem.DropDownItems
                    'If no Release Notes URL - hide the Release Notes Menu
                    If di.Name = "HelpReleaseNoteMenuItem" Then
                        di.Visible = False
                        Exit For
                    End If
                Next
            Else
                releaseNotesURL = acsiLogin.ReleaseNotesURL
            End If

            'CHANGE 1.0.3: Call the Update Download routine to see if a newer version of the program is available for Download
            Dim updater As New ApplicationUpdater.ApplicationUpdater("57", isTestWebAPI, "https://licensing.example")
            ' The update check runs after the login and receives the installing and test flags
            ' taken from the command line.
            updater.InstallUpdate(installing, appFolder, My.Settings.CommonDataFolder, logFile, isTestMode, isTestWebAPI)
            'End CHANGE 1.0.3

            'CHANGE 1.1: Delete older Processing Error and Processing Detail final Error logs
            If Not String.IsNullOrEmpty(My.Settings.CommonDataFolder) Then
                ' Pruning is skipped when CommonDataFolder is empty. The second pattern also
                ' matches files that the first pattern covers, because "Processing_*.log" includes
                ' "Processing_Error_*.log".
                DeleteOldLogs(logFile, "Processing_Error_*.log", appSettings.LogFileRetention)
                DeleteOldLogs(logFile, "Processing_*.log", appSettings.LogFileRetention)
            End If
            'End CHANGE 1.1

            qboEnvironment = "Production"
            ' The SANDBOX switch sets both the environment label and the sandbox argument of the
            ' connection request that follows.
            If isQBOSandbox Then
                qboEnvironment = "Sandbox"
            End If
            qboConnection = APIHelper.CheckinModule.QBOApplicationConnection("57", isTestWebAPI, isQBOSandbox, "https://licensing.example")

            'Set up the AdultMedicalGroupBy List
            MeadowAdultMedicalGroupByList = New List(Of String)
            ' After the ordinal CompareTo sort, the list reads "Class" and then "Item".
            MeadowAdultMedicalGroupByList.Add("Item")
            MeadowAdultMedicalGroupByList.Add("Class")
            'Sort the ListBy groups
            MeadowAdultMedicalGroupByList.Sort(Function(x, y) x.CompareTo(y))

            'Set CheckedIn to False - turns on a call to GetcheckinInfo()
            checkedIn = False

            ' Each processing type's checkbox, button, label and date control follow one flag. A
            ' type that is turned off is fully hidden, which the select-all handler relies on.
            cbProcessBills.Visible = processingBills
            btnProcessBills.Visible = processingBills
            lblBillsProcessed.Visible = processingBills
            dtBills.Visible = processingBills
            cbProcessVendorCredits.Visible = processingVendorCredits
            btnProcessVendorCredits.Visible = processingVendorCredits
            lblVendorCreditsProcessed.Visible = processingVendorCredits
            dtVendorCredits.Visible = processingVendorCredits
            cbCashDrop.Visible = processingCashDrop
            btnCashDrop.Visible = processingCashDrop
            lblDropProcessed.Visible = processingCashDrop
            dtCashDrop.Visible = processingCashDrop
            cbInvAdjustment.Visible = processingInvAdjustment
            btnInvAdjustment.Visible = processingInvAdjustment
            lblInvAdjustmentProcessed.Visible = processingInvAdjustment
            dtInvAdjustment.Visible = processingInvAdjustment

            ' Runs last, after every control's visibility has been set.
            ResetForm()

        Catch ex As Exception
            ' The cause is logged and shown before the form closes.
            CommonMethod.LogEntry(logFile, "Exception while starting: " & ex.Message, True)
            ' In hidden mode the start-up error is only logged. The form still closes.
            If Not hideGUI Then MessageBox.Show("Error starting the program:" & vbLf & vbLf & ex.Message, "Start Error", MessageBoxButtons.OK)
            Me.Close()
            Exit Sub
        End Try
    End Sub

    Private Sub menuFileSettingsTree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFileSettingsTree.Click
        ' Passes the current SelectedLocation, which is an empty string unless it has changed
        ' since start-up.
        CallAppSettingsTreeForm(SelectedLocation)
    End Sub

    Private Sub menuFileDeleteTransactions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFileDeleteTransactions.Click
        CallDeleteTransactionsForm(SelectedLocation)
    End Sub

    Private Sub HelpReleaseNoteMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpReleaseNoteMenuItem.Click
        ' The URL is checked before Process.Start so that a malformed value produces a message
        ' instead of an attempt to launch it.
        If CheckWebAddress(releaseNotesURL) = True Then
            Process.Start(releaseNotesURL)
        Else
            MessageBox.Show("The Release Notes URL """ + releaseNotesURL + """ is invalid", "Invalid URL", MessageBoxButtons.OK)
        End If
    End Sub

    Private Sub HelpViewLogsMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpViewLogsMenuItem.Click
        Dim openLogDialog As New OpenFileDialog

        Try
            ' The dialog opens in logFolder and lists only .log files. The chosen file is opened
            ' with Process.Start, so it uses whatever program the system associates with it.
            With openLogDialog
                .AddExtension = True
                .AddExtension = True
                .InitialDirectory = logFolder
                .Filter = "Log Files|*.log"
                Dim iResult As DialogResult
                iResult = openLogDialog.ShowDialog
                If (iResult = Windows.Forms.DialogResult.OK) Then
                    If openLogDialog.CheckFileExists And openLogDialog.CheckPathExists Then
                        Process.Start(openLogDialog.FileName)
                    End If
                End If
            End With
        Catch ex As AccessViolationException
            ' Access faults get their own title, but both branches show the message and stack
            ' trace and leave the program running.
            MessageBox.Show("Access Exception when attempting to access the Log files" + vbLf + vbLf +
                "Message: " + ex.Message + vbLf + vbLf +
                "Stack Trace: " + ex.StackTrace.ToString,
                "Log Files Error", MessageBoxButtons.OK)
        Catch ex As Exception
            MessageBox.Show("Exception when attempting to access the Log files" + vbLf + vbLf +
                "Message: " + ex.Message + vbLf + vbLf +
                "Stack Trace: " + ex.StackTrace.ToString,
                "Log FIles Error", MessageBoxButtons.OK)
        End Try
    End Sub

    Private Sub lnkViewLogs_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkViewLogs.LinkClicked
        ' The link label and the Help menu give two separate ways to reach the logs.
        Call ViewLogs()
    End Sub

#Region "Help Menu Items"
    Private Sub HelpAboutMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpAboutMenuItem.Click
        ' Shown modally with this form as owner, so the main window is blocked until the About box
        ' closes.
        Dim aboutBox As New AboutBox1
        aboutBox.ShowDialog(Me)
    End Sub
#End Region

#Region "Form Controls"

    ''' <summary>
    ''' The master checkbox copies its state only to checkboxes that are visible. Processing types
    ''' hidden by their flags keep whatever checked state they had. Each copied value can raise that
    ''' checkbox's own CheckedChanged event.
    ''' </summary>
    Private Sub cbProcessSelected_CheckedChanged(sender As Object, e As EventArgs) Handles cbProcessSelected.CheckedChanged
        If cbProcessReceipts.Visible Then cbProcessReceipts.Checked = cbProcessSelected.Checked
        If cbProcessBills.Visible Then cbProcessBills.Checked = cbProcessSelected.Checked
        If cbProcessVendorCredits.Visible Then cbProcessVendorCredits.Checked = cbProcessSelected.Checked
        If cbCashDrop.Visible Then cbCashDrop.Checked = cbProcessSelected.Checked
        If cbInvAdjustment.Visible Then cbInvAdjustment.Checked = cbProcessSelected.Checked

    End Sub

#End Region


End Class
