Imports Intuit.Ipp.Core
Imports Intuit.Ipp.Data
Imports Intuit.Ipp.Security
Imports QBOnlineHelper

''' <summary>
''' A company of the QuickBooks Online stand-in in a new folder, which becomes QBO_STANDIN_DIR.
''' </summary>
Public Class QboStandIn

    ''' <summary>
    ''' A fresh folder for each instance keeps each test's company data apart.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "qbo-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Realm As String

    ''' <summary>
    ''' The realm defaults to a fixed ID that both Ticket and Context use. The company files go in
    ''' Folder, and QBO_STANDIN_DIR is set for the whole process, so the instance built last decides
    ''' which folder that variable names.
    ''' </summary>
    Public Sub New(Optional realm As String = "9130350000000001")
        Me.Realm = realm
        StandIns.QboCompany.Create(Folder, realm)
        Environment.SetEnvironmentVariable("QBO_STANDIN_DIR", Folder)
    End Sub

    Public Function Ticket() As QBOnlineHelper.QBOnlineHelper.AuthTicketInfo
        Return New QBOnlineHelper.QBOnlineHelper.AuthTicketInfo With {.realmId = Realm, .authTicket = "access", .refreshToken = "refresh"}
    End Function

    Public Function Helper() As QBOnlineHelper.QBOnlineHelper
        Return New QBOnlineHelper.QBOnlineHelper("client", "secret", "http://127.0.0.1/callback", "Sandbox", Folder)
    End Function

    Private Function Context() As ServiceContext
        ' The context uses the same "access" token as Ticket and points its QBO base URL at
        ' Folder, a path rather than a web address.
        Dim ctx As New ServiceContext(Realm, IntuitServicesType.QBO, New OAuth2RequestValidator("access"))
        ctx.IppConfiguration.BaseUrl.Qbo = Folder
        Return ctx
    End Function

    ''' <summary>Adds rows straight into the company, as its own data.</summary>
    Public Function Add(Of T As IEntity)(ParamArray rows As T()) As T
        ' All rows go in through one opened company. The last row added is returned, or Nothing if
        ' no rows are given.
        Dim added As T = Nothing
        Using company = StandIns.QboCompany.Open(Context(), True)
            For Each row In rows
                added = CType(company.Add(row), T)
            Next
        End Using
        Return added
    End Function

    Public Function Query(Of T)(queryText As String) As List(Of T)
        ' Queries run through the Intuit SDK's QueryService on the same context, so they see what
        ' Add and the helper wrote.
        Return New Intuit.Ipp.QueryFilter.QueryService(Of T)(Context()).ExecuteIdsQuery(queryText).ToList()
    End Function

End Class
