''' <summary>
''' Intuit sign-in window on Windows Forms' WebBrowser. When navigation reaches the redirect URL the
''' form reads code and realmId from its query and closes. Closed early, both stay empty.
''' </summary>
Public Class AuthFormIE
    Inherits Form

    Private WithEvents browser As WebBrowser
    Private redirectUrl As String = ""

    Public Property RealmId As String = ""
    Public Property Code As String = ""

    Public Sub Initialize(authorizeUrl As String, redirectUrl As String)
        Me.redirectUrl = redirectUrl
        Text = "Connect to QuickBooks Online"
        Size = New Size(800, 700)
        StartPosition = FormStartPosition.CenterScreen
        browser = New WebBrowser With {.Dock = DockStyle.Fill, .ScriptErrorsSuppressed = True}
        Controls.Add(browser)
        browser.Navigate(authorizeUrl)
    End Sub

    Private Sub browser_Navigating(sender As Object, e As WebBrowserNavigatingEventArgs) Handles browser.Navigating
        If IsRedirect(e.Url.ToString, redirectUrl, Code, RealmId) Then Close()
    End Sub

    ''' <summary>
    ''' True when address is the redirect URL; code and realmId are then read from its query.
    ''' </summary>
    Friend Shared Function IsRedirect(address As String, redirectUrl As String, ByRef code As String, ByRef realmId As String) As Boolean
        If String.IsNullOrEmpty(address) OrElse String.IsNullOrEmpty(redirectUrl) OrElse
            Not address.StartsWith(redirectUrl, StringComparison.OrdinalIgnoreCase) Then Return False
        Dim query = System.Web.HttpUtility.ParseQueryString(New Uri(address).Query)
        code = If(query("code"), "")
        realmId = If(query("realmId"), "")
        Return True
    End Function

End Class
