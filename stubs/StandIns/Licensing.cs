// Stand-in for the vendor's licensing and check-in service (APIHelper) and its update service
// (ApplicationUpdater). The licence server always refuses (code 601); nothing here can pass the
// licence check. QBOApplicationConnection hands out the app connection of the QuickBooks Online
// stand-in, its QueryBaseURL being the folder named by the environment variable QBO_STANDIN_DIR.
using System;
using System.IO;

namespace APIHelper
{
    public class CheckinClass
    {
        public class ACSILoginResponse
        {
            public int Code { get; set; }
            public string Message { get; set; }
            public bool IsDemo { get; set; }
            public DateTime? KillDate { get; set; }
            public int? CountRemaining { get; set; }
            public string ReleaseNotesURL { get; set; }
        }

        public class QBOConnection
        {
            public string ClientID { get; set; }
            public string ClientSecret { get; set; }
            public string RedirectURL { get; set; }
            public string QueryBaseURL { get; set; }
        }
    }

    public static class CheckinModule
    {
        public static CheckinClass.ACSILoginResponse ACSIProductLogin(string userName, string encryptedPassword,
            string productId, bool flag, bool isTestWebAPI, string url) =>
            new CheckinClass.ACSILoginResponse { Code = 601, Message = "The licensing service refused the login." };

        public static CheckinClass.QBOConnection QBOApplicationConnection(string productId, bool isTestWebAPI, bool isSandbox, string url) =>
            new CheckinClass.QBOConnection
            {
                ClientID = "standin-client",
                ClientSecret = "standin-secret",
                RedirectURL = "http://127.0.0.1/qbo-standin/callback",
                QueryBaseURL = Environment.GetEnvironmentVariable("QBO_STANDIN_DIR") ?? ""
            };

        public static bool GeneralProductActivity(string identifier, int productId, bool isTestWebAPI, string userName, string url) => false;
    }
}

namespace ApplicationUpdater
{
    public class ApplicationUpdater
    {
        public ApplicationUpdater(string productId, bool isTestWebAPI, string url) { }

        public bool InstallUpdate(bool installing, string appFolder, string commonDataFolder, string logFile, bool isTestMode, bool isTestWebAPI)
        {
            File.AppendAllText(logFile, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + "  No newer version is offered." + Environment.NewLine);
            return false;
        }
    }
}
