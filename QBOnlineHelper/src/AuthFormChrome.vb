Imports CefSharp
Imports CefSharp.WinForms

''' <summary>
''' Intuit sign-in window on the Chromium browser control. When navigation reaches the redirect URL
''' the form reads code and realmId from its query and closes. Closed early, both stay empty.
''' </summary>
Public Class AuthFormChrome
    Inherits Form

    Private WithEvents browser As ChromiumWebBrowser
    Private redirectUrl As String = ""

    Public Property RealmId As String = ""
    Public Property Code As String = ""

    Public Sub Initialize(authorizeUrl As String, redirectUrl As String, termsOfServiceUrl As String, dataPrivacyUrl As String)
        Me.redirectUrl = redirectUrl
        Text = "Connect to QuickBooks Online"
        Size = New Size(800, 700)
        StartPosition = FormStartPosition.CenterScreen
        browser = New ChromiumWebBrowser(authorizeUrl) With {.Dock = DockStyle.Fill}
        Controls.Add(browser)
    End Sub

    Private Sub browser_AddressChanged(sender As Object, e As AddressChangedEventArgs) Handles browser.AddressChanged
        ' The control may raise this off the UI thread.
        BeginInvoke(New Action(Sub()
                                   If AuthFormIE.IsRedirect(e.Address, redirectUrl, Code, RealmId) Then Close()
                               End Sub))
    End Sub

End Class
