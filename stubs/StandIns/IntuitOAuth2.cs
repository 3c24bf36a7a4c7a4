// Stand-in for Intuit's sign-in service (Intuit.Ipp.OAuth2PlatformClient). No user signs in: the
// authorization URL is the redirect URL itself, carrying a new code, the state and the realm of the
// first company in the QuickBooks Online stand-in folder (environment variable QBO_STANDIN_DIR), as if
// the user had signed in and picked that company. Code and refresh-token exchanges give new tokens and,
// like the calls to the service they stand for, complete asynchronously.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;

namespace Intuit.Ipp.OAuth2PlatformClient
{
    public enum OidcScopes { Accounting = 6 }

    public class TokenResponse
    {
        public string AccessToken { get; set; }
        public string RefreshToken { get; set; }
    }

    public class OAuth2Client
    {
        private readonly string _redirectUri;

        public OAuth2Client(string clientId, string clientSecret, string redirectUri, string environment)
        {
            _redirectUri = redirectUri;
        }

        public string GetAuthorizationURL(List<OidcScopes> scopes)
        {
            var folder = Environment.GetEnvironmentVariable("QBO_STANDIN_DIR") ?? "";
            var realm = Directory.Exists(folder)
                ? Directory.GetFiles(folder, "*.json").Select(Path.GetFileNameWithoutExtension).OrderBy(n => n, StringComparer.Ordinal).FirstOrDefault()
                : null;
            var state = Guid.NewGuid().ToString("N");
            return realm == null
                ? _redirectUri + "?error=access_denied&state=" + state
                : _redirectUri + "?code=" + Guid.NewGuid().ToString("N") + "&state=" + state + "&realmId=" + Uri.EscapeDataString(realm);
        }

        public Task<TokenResponse> GetBearerTokenAsync(string code)
        {
            if (string.IsNullOrEmpty(code)) throw new System.Exception("invalid_grant: no authorization code");
            return Task.Run(NewTokens);
        }

        public Task<TokenResponse> RefreshTokenAsync(string refreshToken)
        {
            if (string.IsNullOrWhiteSpace(refreshToken)) throw new System.Exception("Unauthorized: invalid_grant (no refresh token)");
            return Task.Run(NewTokens);
        }

        private static TokenResponse NewTokens() =>
            new TokenResponse { AccessToken = Guid.NewGuid().ToString("N"), RefreshToken = Guid.NewGuid().ToString("N") };
    }
}
