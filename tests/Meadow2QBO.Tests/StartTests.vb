Imports Meadow2QBO

''' <summary>
''' The start (licence login, which the licensing stand-in refuses) and the Help and File menu jobs.
''' </summary>
<Collection("UI")>
Public Class StartTests

    Private Shared Sub UseDataFolder(Optional userName As String = "", Optional password As String = "")
        Dim settings = Global.Meadow2QBO.My.MySettings.Default
        settings.CommonDataFolder = Path.Combine(Path.GetTempPath(), "meadow2qbo-" & Guid.NewGuid().ToString("N"))
        settings.ACSIUserName = userName
        settings.ACSIEncryptedPassword = password
    End Sub

    <Fact>
    Public Sub Start_RefusedLogin_ReEnterYesShowsTheLoginAgain_CancelCloses()
        UseDataFolder()
        Dim logins = 0
        ' Answers every non-login dialog, such as the re-enter prompt, with Yes. The first login
        ' is filled in and submitted with its own OK button, and the second login is cancelled.
        Using dialogs As New Dialogs(Function(dialog, text)
                                         Dim login = TryCast(dialog, ProductLogin)
                                         If login Is Nothing Then Return DialogResult.Yes
                                         logins += 1
                                         ' Stopping at the second login ends the retry loop, which
                                         ' is why exactly two logins are expected below.
                                         If logins > 1 Then Return DialogResult.Cancel
                                         login.txtUserName.Text = "manager"
                                         login.txtPassword.Text = "secret"
                                         login.btnOK.PerformClick()
                                         ' None tells Dialogs to leave DialogResult alone, because
                                         ' the OK click has already dealt with the form.
                                         Return DialogResult.None
                                     End Function)
            Dim main As New Main
            main.Show()
            ' Runs the message loop until startup gives up; a disposed or hidden main form both
            ' count as closed.
            PumpUntil(Function() main.IsDisposed OrElse Not main.Visible)

            Assert.Equal(2, logins)
            Assert.Contains("Re-enter login credentials?", dialogs.MessageContaining("Error Code: 601"))
            ' A refused login made from the dialog does not leave the typed user name saved in
            ' settings.
            Assert.Equal("", Global.Meadow2QBO.My.MySettings.Default.ACSIUserName)
            Assert.Contains("Product Verification Login failed.", File.ReadAllText(logFile))
        End Using
    End Sub

    <Fact>
    Public Sub Start_SavedCredentialsRefused_NoClosesWithTheVerificationError()
        ' Saved credentials are given, so startup uses them directly and no login dialog is
        ' expected.
        UseDataFolder("manager", "c2VjcmV0")
        ' Cancel for a login, No for the re-enter prompt, and OK for any other message. This makes
        ' the refusal of the saved credentials end the program.
        Using dialogs As New Dialogs(Function(dialog, text) If(TypeOf dialog Is ProductLogin, DialogResult.Cancel, If(text.Contains("Re-enter"), DialogResult.No, DialogResult.OK)))
            Dim main As New Main
            main.Show()
            PumpUntil(Function() main.IsDisposed OrElse Not main.Visible)

            Assert.DoesNotContain(dialogs.Shown, Function(f) TypeOf f Is ProductLogin)
            ' Two message boxes are expected, and the second is the verification failure; the
            ' refusal code goes to the log rather than to that check.
            Assert.Equal(2, dialogs.Messages.Count)
            Assert.StartsWith("Product Verification failed.", dialogs.Messages(1))
            Assert.Contains("Error Code: 601", File.ReadAllText(logFile))
        End Using
    End Sub

    <Fact>
    Public Sub Start_CancelOnTheLoginCloses()
        UseDataFolder()
        ' Cancel answers everything; the login must be the only dialog shown, with no message box
        ' before or after it.
        Using dialogs As New Dialogs(Function(dialog, text) DialogResult.Cancel)
            Dim main As New Main
            main.Show()
            PumpUntil(Function() main.IsDisposed OrElse Not main.Visible)

            Assert.IsType(Of ProductLogin)(dialogs.Shown.Single())
            Assert.Empty(dialogs.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub Start_AFailureBeforeTheLoginIsShownAndCloses()
        UseDataFolder()
        ' A file is written where the data folder should be, so startup fails before any login.
        ' Only the general startup error is shown.
        File.WriteAllText(Global.Meadow2QBO.My.MySettings.Default.CommonDataFolder, "not a folder")
        Using dialogs As New Dialogs(Function(dialog, text) DialogResult.OK)
            Dim main As New Main
            main.Show()
            PumpUntil(Function() main.IsDisposed OrElse Not main.Visible)

            Assert.StartsWith("Error starting the program:", dialogs.Messages.Single())
        End Using
    End Sub

    <Fact>
    Public Sub About_ShowsTitleVersionAndCompany()
        Dim shop As New Shop
        Dim about As AboutBox1 = Nothing
        Using dialogs As New Dialogs(Function(dialog, text)
                                         ' Keeps the about box so its labels can be read after the
                                         ' click. Dialogs disposes it at End Using, so the asserts
                                         ' stay inside the block.
                                         about = TryCast(dialog, AboutBox1)
                                         Return DialogResult.OK
                                     End Function)
            Dim main = shop.ShowMain()
            main.HelpAboutMenuItem.PerformClick()

            Assert.Equal("Meadow to QuickBooks Integrator", about.lblProductName.Text)
            Assert.Equal("Version 1.3.0.0", about.lblVersion.Text)
            Assert.Equal("Lanmevex", about.lblCompanyName.Text)
            main.Close()
        End Using
    End Sub

    <Fact>
    Public Sub Exit_ClosesMain()
        Dim main = New Shop().ShowMain()

        main.btnExit.PerformClick()

        Assert.True(main.IsDisposed OrElse Not main.Visible)
    End Sub

    <Fact>
    Public Sub ViewLogs_MenuAndLinkOpenAFileDialogOnTheLogsFolder()
        Dim shop As New Shop
        Dim folders As New List(Of String)
        Using dialogs As New Dialogs(Function(dialog, text)
                                         ' Reads the file dialog's private owner and that object's
                                         ' lastFolder through reflection. GetFullPath normalises
                                         ' the path so it compares equal to the expected logs
                                         ' folder.
                                         folders.Add(Path.GetFullPath(CStr(PrivateField(PrivateField(dialog, "owner"), "lastFolder"))))
                                         Return DialogResult.Cancel
                                     End Function)
            Dim main = shop.ShowMain()
            main.HelpViewLogsMenuItem.PerformClick()
            ' The link is enabled, and its private click handler is invoked directly with event
            ' args built for its first link, instead of simulating a click.
            main.lnkViewLogs.Links(0).Enabled = True
            CallPrivate(main, "lnkViewLogs_LinkClicked", main.lnkViewLogs, New LinkLabelLinkClickedEventArgs(main.lnkViewLogs.Links(0)))

            Dim logs = Path.GetFullPath(Path.Combine(shop.Program.Folder, "Logs"))
            Assert.Equal({logs, logs}, folders)
            ' Opening the logs also leaves today's processing log, named Processing_ plus the date
            ' as yyyyMMdd with a .Log extension.
            Assert.True(File.Exists(Path.Combine(logs, "Processing_" & Date.Now.ToString("yyyyMMdd") & ".Log")))
            main.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ViewUsersGuide_UnreachableAddressIsReportedInvalid()
        Dim main = New Shop().ShowMain()
        ' Points the release notes at a loopback address on port 9, which nothing in this test
        ' listens on, so the address check fails.
        releaseNotesURL = "http://127.0.0.1:9/guide"
        Using dialogs As New Dialogs(Function(dialog, text) DialogResult.OK)
            main.HelpReleaseNoteMenuItem.PerformClick()

            Assert.Equal("The Release Notes URL ""http://127.0.0.1:9/guide"" is invalid", dialogs.Messages.Single())
        End Using
        ' Main is closed after End Using so that the message box has been answered and disposed
        ' first.
        main.Close()
    End Sub

End Class
