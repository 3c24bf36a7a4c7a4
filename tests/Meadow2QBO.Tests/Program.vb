Imports Meadow2QBO

''' <summary>
''' What Main_Load sets up once the licence login has succeeded (folders, settings, the QuickBooks
''' Online connection from the licensing stand-in), on a shared data folder of the test's own. The
''' licensing stand-in refuses every login, so tests begin here, behind the check.
''' </summary>
Public Class BehindLicence

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "meadow2qbo-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Folder)
        ' As after Main_Load's settings upgrade.
        Global.Meadow2QBO.My.MySettings.Default.SettingsVersion = GetType(Main).Assembly.GetName().Version.ToString()
        Global.Meadow2QBO.My.MySettings.Default.CommonDataFolder = Folder
        EstablishFoldersAndFiles()
        appSettings = New AppClassHelper.AppSettings(appFolder)
        Call New ApplicationUpdater.ApplicationUpdater("57", False, "https://licensing.example").InstallUpdate(False, appFolder, Folder, logFile, False, False)
        DeleteOldLogs(logFile, "Processing_Error_*.log", appSettings.LogFileRetention)
        DeleteOldLogs(logFile, "Processing_*.log", appSettings.LogFileRetention)
        qboEnvironment = "Production"
        qboConnection = APIHelper.CheckinModule.QBOApplicationConnection("57", False, False, "https://licensing.example")
        MeadowAdultMedicalGroupByList = New List(Of String) From {"Class", "Item"}
        ActiveQBORealmID = ""
        adjustLocalTime = 0
    End Sub

    Public Function Log() As String
        Return If(File.Exists(logFile), File.ReadAllText(logFile), "")
    End Function

End Class

''' <summary>
''' Main as it stands once the licence login has succeeded: its Load runs only what follows the login.
''' </summary>
Public Class MainBehindLicence
    Inherits Main

    Protected Overrides Sub OnLoad(e As EventArgs)
        For Each rowControl As Control In {cbProcessVendorCredits, btnProcessVendorCredits, lblVendorCreditsProcessed, dtVendorCredits,
                                           cbCashDrop, btnCashDrop, lblDropProcessed, dtCashDrop,
                                           cbInvAdjustment, btnInvAdjustment, lblInvAdjustmentProcessed, dtInvAdjustment}
            rowControl.Visible = False
        Next
        CallPrivate(Me, "ResetForm")
    End Sub

End Class
