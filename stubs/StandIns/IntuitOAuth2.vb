' Stand-in for Intuit's sign-in service (Intuit.Ipp.OAuth2PlatformClient). No user signs in: the
' authorization URL is the redirect URL itself, carrying a new code, the state and the realm of the
' first company in the QuickBooks Online stand-in folder (environment variable QBO_STANDIN_DIR), as if
' the user had signed in and picked that company. Code and refresh-token exchanges give new tokens and,
' like the calls to the service they stand for, complete asynchronously.
Imports System.IO

Namespace Intuit.Ipp.OAuth2PlatformClient

    Public Enum OidcScopes
        Accounting = 6
    End Enum

    Public Class TokenResponse
        Public Property AccessToken As String
        Public Property RefreshToken As String
    End Class

    Public Class OAuth2Client

        Private ReadOnly _redirectUri As String

        Public Sub New(clientId As String, clientSecret As String, redirectUri As String, environment As String)
            _redirectUri = redirectUri
        End Sub

        Public Function GetAuthorizationURL(scopes As List(Of OidcScopes)) As String
            Dim folder = If(Environment.GetEnvironmentVariable("QBO_STANDIN_DIR"), "")
            Dim realm As String = Nothing
            If Directory.Exists(folder) Then
                realm = Directory.GetFiles(folder, "*.json").Select(Function(f) Path.GetFileNameWithoutExtension(f)).OrderBy(Function(n) n, StringComparer.Ordinal).FirstOrDefault()
            End If
            Dim state = Guid.NewGuid().ToString("N")
            If realm Is Nothing Then Return _redirectUri & "?error=access_denied&state=" & state
            Return _redirectUri & "?code=" & Guid.NewGuid().ToString("N") & "&state=" & state & "&realmId=" & Uri.EscapeDataString(realm)
        End Function

        Public Function GetBearerTokenAsync(code As String) As Task(Of TokenResponse)
            If String.IsNullOrEmpty(code) Then Throw New System.Exception("invalid_grant: no authorization code")
            Return Task.Run(Function() NewTokens())
        End Function

        Public Function RefreshTokenAsync(refreshToken As String) As Task(Of TokenResponse)
            If String.IsNullOrWhiteSpace(refreshToken) Then Throw New System.Exception("Unauthorized: invalid_grant (no refresh token)")
            Return Task.Run(Function() NewTokens())
        End Function

        Private Shared Function NewTokens() As TokenResponse
            Return New TokenResponse With {.AccessToken = Guid.NewGuid().ToString("N"), .RefreshToken = Guid.NewGuid().ToString("N")}
        End Function

    End Class

End Namespace
