' Stand-in for the vendor's licensing and check-in service (APIHelper) and its update service
' (ApplicationUpdater). The licence server always refuses (code 601); nothing here can pass the
' licence check. QBOApplicationConnection hands out the app connection of the QuickBooks Online
' stand-in, its QueryBaseURL being the folder named by the environment variable QBO_STANDIN_DIR.
Imports System.IO

Namespace APIHelper

    Public Class CheckinClass

        Public Class ACSILoginResponse
            Public Property Code As Integer
            Public Property Message As String
            Public Property IsDemo As Boolean
            Public Property KillDate As DateTime?
            Public Property CountRemaining As Integer?
            Public Property ReleaseNotesURL As String
        End Class

        Public Class QBOConnection
            Public Property ClientID As String
            Public Property ClientSecret As String
            Public Property RedirectURL As String
            Public Property QueryBaseURL As String
        End Class

    End Class

    Public Module CheckinModule

        Public Function ACSIProductLogin(userName As String, encryptedPassword As String, productId As String, flag As Boolean, isTestWebAPI As Boolean, url As String) As CheckinClass.ACSILoginResponse
            Return New CheckinClass.ACSILoginResponse With {.Code = 601, .Message = "The licensing service refused the login."}
        End Function

        Public Function QBOApplicationConnection(productId As String, isTestWebAPI As Boolean, isSandbox As Boolean, url As String) As CheckinClass.QBOConnection
            Return New CheckinClass.QBOConnection With {
                .ClientID = "standin-client",
                .ClientSecret = "standin-secret",
                .RedirectURL = "http://127.0.0.1/qbo-standin/callback",
                .QueryBaseURL = If(Environment.GetEnvironmentVariable("QBO_STANDIN_DIR"), "")}
        End Function

        Public Function GeneralProductActivity(identifier As String, productId As Integer, isTestWebAPI As Boolean, userName As String, url As String) As Boolean
            Return False
        End Function

    End Module

End Namespace

Namespace ApplicationUpdater

    Public Class ApplicationUpdater

        Public Sub New(productId As String, isTestWebAPI As Boolean, url As String)
        End Sub

        Public Function InstallUpdate(installing As Boolean, appFolder As String, commonDataFolder As String, logFile As String, isTestMode As Boolean, isTestWebAPI As Boolean) As Boolean
            File.AppendAllText(logFile, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & "  No newer version is offered." & Environment.NewLine)
            Return False
        End Function

    End Class

End Namespace
