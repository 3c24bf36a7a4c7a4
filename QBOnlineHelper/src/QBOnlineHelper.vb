' Wraps the Intuit OAuth2 and QBO data SDK. It gets an access ticket through an embedded browser
' login or a token refresh, then runs queries, add/update/delete calls and PDF downloads against
' one company. Each data method takes an AuthTicketInfo and builds a fresh ServiceContext from its
' access token and realm id, aimed at the base URL given to the constructor, so the helper itself
' holds only configuration. Callers are expected to get a ticket through getAuthTicketInfo before
' any query. getCollection, getCount, FindByID and GetPDF retry when an exception's message is
' exactly "429"; the other calls do not.
Imports Intuit.Ipp.OAuth2PlatformClient
Imports Intuit.Ipp.Data
Imports Intuit.Ipp.Core
Imports Intuit.Ipp.QueryFilter
Imports System.Text
Imports Intuit.Ipp.Security
Imports System.Web
Imports Intuit.Ipp.DataService
''' <summary>
''' Holds only the app credentials and URLs passed to the constructor. Tokens live in AuthTicketInfo
''' objects that callers keep and pass back in, so one helper can serve any number of tickets.
''' </summary>
Public Class QBOnlineHelper

    Dim _clientId As String 'clientid
    Dim _clientSecret As String 'clientsecret
    Dim _redirectURL As String 'redirectURL
    Dim _environment As String 'environment

    ''' <summary>
    ''' Assigned to context.IppConfiguration.BaseUrl.Qbo in every method that builds a
    ''' ServiceContext, so it decides which host all data calls reach.
    ''' </summary>
    Dim _queryBaseUrl As String

    ''' <summary>
    ''' Passed on only by loginWebChromeAsync to AuthFormChrome.Initialize, together with
    ''' _dataPrivacyUrl; the IE login does not use either.
    ''' </summary>
    Dim _termsOfServiceUrl As String
    Dim _dataPrivacyUrl As String

    ''' <summary>
    ''' The two optional URLs default to empty strings and are forwarded unchanged to the Chrome
    ''' login form, and to the new helper that getAuthTicketInfoFromLogin builds.
    ''' </summary>
    Public Sub New(clientId As String, clientSecret As String, redirectURL As String, environment As String, queryBaseUrl As String, Optional ByVal termsOfServiceUrl As String = "", Optional ByVal dataPrivacyUrl As String = "")

        _clientId = clientId
        _clientSecret = clientSecret
        _redirectURL = redirectURL
        _environment = environment

        _queryBaseUrl = queryBaseUrl
        _termsOfServiceUrl = termsOfServiceUrl
        _dataPrivacyUrl = dataPrivacyUrl

    End Sub

    ''' <summary>
    ''' Writes the same value under the per-user FEATURE_BROWSER_EMULATION key, in both the
    ''' WOW6432Node path and the native path. It does this for two value names, the executable's own
    ''' name and the same name with ".vshost.exe", so four writes in all. CreateSubKey opens the key
    ''' if it already exists, so calling this again overwrites the values.
    ''' </summary>
    Private Sub SetBrowserFeatureControlKey()
        ' Takes the name from the running executable's path, so an executable named App.exe gives
        ' "App.exe" and "App.vshost.exe" as the value names.
        Dim moduleName As String = System.IO.Path.GetFileNameWithoutExtension(System.Windows.Forms.Application.ExecutablePath)
        Dim moduleNameVshost As String = moduleName + ".vshost.exe"
        moduleName = moduleName + ".exe"
        Dim featureControlKey = My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\WOW6432Node\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_BROWSER_EMULATION")
        featureControlKey.SetValue(moduleName, "11000", Microsoft.Win32.RegistryValueKind.DWord)
        featureControlKey.Close()

        featureControlKey = My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\WOW6432Node\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_BROWSER_EMULATION")
        featureControlKey.SetValue(moduleNameVshost, "11000", Microsoft.Win32.RegistryValueKind.DWord)
        featureControlKey.Close()

        featureControlKey = My.Computer.Registry.CurrentUser.CreateSubKey("Software\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_BROWSER_EMULATION")
        featureControlKey.SetValue(moduleName, "11000", Microsoft.Win32.RegistryValueKind.DWord)
        featureControlKey.Close()

        featureControlKey = My.Computer.Registry.CurrentUser.CreateSubKey("Software\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_BROWSER_EMULATION")
        featureControlKey.SetValue(moduleNameVshost, "11000", Microsoft.Win32.RegistryValueKind.DWord)
        featureControlKey.Close()
    End Sub

    ''' <summary>
    ''' Backslash-escapes single quotes so text can sit inside a quoted literal in a query string.
    ''' For example, Joe's becomes Joe\'s. No other characters are changed.
    ''' </summary>
    Public Function EscapeText(inString As String) As String
        Return Replace(inString, "'", "\'")
    End Function

    ''' <summary>
    ''' Carries the access token (authTicket), the company realm id and the refresh token between
    ''' calls. Each field starts as an empty string rather than Nothing, so getAuthTicketInfo treats
    ''' a new instance as needing a full login.
    ''' </summary>
    Public Class AuthTicketInfo

        Public authTicket As String = ""
        Public realmId As String = ""
        Public refreshToken As String = ""

    End Class


#Region "Authentication"


    ''' <summary>
    ''' Runs the OAuth2 authorization-code flow in a dialog that hosts the IE-based browser control.
    ''' It returns a ticket with all three fields filled when the form reports a realm id, and a
    ''' ticket with empty fields otherwise. No caller in this class uses this variant; the refresh
    ''' and login paths all go through loginWebChromeAsync.
    ''' </summary>
    Public Async Function loginWebIEAsync() As Task(Of AuthTicketInfo)

        Dim _authTicketInfo As New AuthTicketInfo

        Dim sb As New StringBuilder()
        'QBO Stuff
        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
        ' A new OAuth2Client is built from the stored credentials on each login. The same client
        ' instance must do the code exchange later, because it is the one that produced the
        ' authorization URL.
        Dim oauth2Client = New OAuth2Client(_clientId, _clientSecret, _redirectURL, _environment)
        Dim ListOfScopes As New List(Of Intuit.Ipp.OAuth2PlatformClient.OidcScopes)
        ' Only the Accounting scope is requested, so the resulting token covers data calls and not
        ' identity or payment scopes.
        ListOfScopes.Add(OidcScopes.Accounting)

        'get the url to connect to QBO
        Dim authorizeUrl As String = oauth2Client.GetAuthorizationURL(ListOfScopes)

        '*This walkthrough uses a Windows Form application that adds a web browser control...
        'to the application. This sets the registry key so the Web browser control knows what...
        'IE version to use to display pages.


        SetBrowserFeatureControlKey()

        ' The registry values must be in place before the form and its browser control are
        ' created, which is why SetBrowserFeatureControlKey runs first.
        ' Using disposes the form and its browser control once the dialog is done with.
        Using AuthForm As New AuthFormIE

            ' The form is given the authorization URL to open and the redirect URL to watch for.
            ' After ShowDialog returns, its RealmId and Code properties carry what the redirect
            ' delivered.
            AuthForm.Initialize(authorizeUrl, _redirectURL)

            AuthForm.ShowDialog()

            ' Both checks must pass before the code is exchanged. A Nothing or empty realm id, for
            ' example when the user closes the window, skips the exchange and returns the empty
            ' ticket.
            If Not AuthForm.RealmId Is Nothing Then
                If Not String.IsNullOrEmpty(AuthForm.RealmId) Then
                    _authTicketInfo.realmId = AuthForm.RealmId
                    ' Exchanges the one-time authorization code for the access and refresh tokens.
                    ' A failure here propagates to the caller, and no partial ticket is returned.
                    Dim tokenResp As Intuit.Ipp.OAuth2PlatformClient.TokenResponse = Await oauth2Client.GetBearerTokenAsync(AuthForm.Code)
                    _authTicketInfo.authTicket = tokenResp.AccessToken
                    _authTicketInfo.refreshToken = tokenResp.RefreshToken
                End If
            End If
        End Using

        Return _authTicketInfo


    End Function


    ''' <summary>
    ''' Same flow as loginWebIEAsync, but it uses AuthFormChrome and skips the registry step. This
    ''' is the login that getAuthTicketInfoFromReferesh and getAuthTicketInfoFromLogin fall back to.
    ''' </summary>
    Public Async Function loginWebChromeAsync() As Task(Of AuthTicketInfo)

        Dim _authTicketInfo As New AuthTicketInfo

        Dim sb As New StringBuilder()

        ' A window closed early gives a ticket with empty fields. A failure, such as a failed
        ' code exchange, reaches the caller as an exception.
        Try
            'QBO Stuff
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            Dim oauth2Client = New OAuth2Client(_clientId, _clientSecret, _redirectURL, _environment)
            Dim ListOfScopes As New List(Of Intuit.Ipp.OAuth2PlatformClient.OidcScopes)
            ListOfScopes.Add(OidcScopes.Accounting)

            'get the url to connect to QBO
            Dim authorizeUrl As String = oauth2Client.GetAuthorizationURL(ListOfScopes)

            ' Using disposes the form and its browser control once the dialog is done with.
            Using AuthForm As New AuthFormChrome

                ' Unlike the IE form, this form also receives the terms-of-service and
                ' data-privacy URLs held by the helper. They are empty strings when the
                ' constructor was not given them.
                AuthForm.Initialize(authorizeUrl, _redirectURL, _termsOfServiceUrl, _dataPrivacyUrl)

                AuthForm.ShowDialog()

                If Not AuthForm.RealmId Is Nothing Then
                    If Not String.IsNullOrEmpty(AuthForm.RealmId) Then
                        _authTicketInfo.realmId = AuthForm.RealmId
                        Dim tokenResp As Intuit.Ipp.OAuth2PlatformClient.TokenResponse = Await oauth2Client.GetBearerTokenAsync(AuthForm.Code)
                        _authTicketInfo.authTicket = tokenResp.AccessToken
                        _authTicketInfo.refreshToken = tokenResp.RefreshToken

                    End If
                End If
            End Using

        Catch ex As Exception
            Throw
        End Try

        Return _authTicketInfo


    End Function


#End Region




#Region "Queries"

    ''' <summary>
    ''' Fetches bill payments whose TxnDate falls inside the range, with both ends included. It
    ''' makes a single query with no retry and no StartPosition or MaxResults clause, so it returns
    ''' whatever one response holds.
    ''' </summary>
    Public Function getPaymentCollection(fromDate As Date, todate As Date, _authTicketInfo As AuthTicketInfo) As IReadOnlyCollection(Of BillPayment)


        Dim validator As IRequestValidator
        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
        validator = New OAuth2RequestValidator(_authTicketInfo.authTicket)

        Dim context As Intuit.Ipp.Core.ServiceContext
        context = New Intuit.Ipp.Core.ServiceContext(_authTicketInfo.realmId, Intuit.Ipp.Core.IntuitServicesType.QBO, validator)
        ' Points the SDK at the configured host rather than its default. Every other context built
        ' in this class repeats this step.
        context.IppConfiguration.BaseUrl.Qbo = _queryBaseUrl

        Dim service As New Intuit.Ipp.QueryFilter.QueryService(Of Intuit.Ipp.Data.BillPayment)(context)

        Dim SqlWhere As New StringBuilder("SELECT * FROM BillPayment where  TxnDate >= '")
        ' Only the date part is sent, as yyyy-MM-dd, so any time of day on fromDate or todate is
        ' ignored.
        SqlWhere.Append(fromDate.ToString("yyyy-MM-dd"))
        SqlWhere.Append("' and TxnDate <= '")
        SqlWhere.Append(todate.ToString("yyyy-MM-dd"))
        SqlWhere.Append("' ")

        Dim DataItem As IReadOnlyCollection(Of BillPayment) = service.ExecuteIdsQuery(SqlWhere.ToString)

        Return DataItem

    End Function

    ''' <summary>
    ''' Copies the read-only result of getPaymentCollection into a mutable List in the order the
    ''' service returned. Exceptions from the query pass through unchanged.
    ''' </summary>
    Public Function getPaymentList(fromDate As Date, todate As Date, _authTicketInfo As AuthTicketInfo) As List(Of BillPayment)

        Dim PaymentList As New List(Of BillPayment)

        Dim DataItem As IReadOnlyCollection(Of BillPayment) = getPaymentCollection(fromDate, todate, _authTicketInfo)

        For Each _BillPayment In DataItem
            PaymentList.Add(_BillPayment)
        Next

        Return PaymentList

    End Function


    ''' <summary>
    ''' Runs one query and returns the raw collection. An exception whose message is exactly "429"
    ''' leads to a one-second sleep and another try. Any other exception is rethrown at once.
    ''' </summary>
    Private Function getCollection(Of T As IEntity)(ByVal queryString As String, _authTicketInfo As AuthTicketInfo) As IReadOnlyCollection(Of T)


        Dim MaxRetry As Integer = 10
        Dim RetryCount As Integer

        Try
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

            Dim validator As IRequestValidator
            validator = New OAuth2RequestValidator(_authTicketInfo.authTicket)

            Dim context As Intuit.Ipp.Core.ServiceContext
            context = New Intuit.Ipp.Core.ServiceContext(_authTicketInfo.realmId, Intuit.Ipp.Core.IntuitServicesType.QBO, validator)
            context.IppConfiguration.BaseUrl.Qbo = _queryBaseUrl

            Dim service As New Intuit.Ipp.QueryFilter.QueryService(Of T)(context)

            While True
                Try
                    Dim data = service.ExecuteIdsQuery(queryString)
                    Return data

                Catch Ex As Exception
                    If Ex.Message = "429" Then
                        System.Threading.Thread.Sleep(1000)

                        RetryCount = RetryCount + 1
                        ' Retries stop once the counter exceeds MaxRetry. With MaxRetry at 10, the
                        ' eleventh consecutive "429" failure is rethrown after about eleven
                        ' seconds of sleeping in total.
                        If RetryCount > MaxRetry Then
                            Throw Ex
                        End If
                    Else
                        Throw Ex
                    End If
                End Try
            End While

        Catch ex As Exception
            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Follows the same retry rules as getCollection, but returns the number of items in the
    ''' collection the query yields rather than the items themselves. GetList passes it a COUNT(*)
    ''' query and uses the result to choose a paging strategy.
    ''' </summary>
    Private Function getCount(Of T As IEntity)(ByVal queryString As String, _authTicketInfo As AuthTicketInfo) As Integer

        Dim MaxRetry As Integer = 10
        Dim RetryCount As Integer

        Try
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

            Dim validator As IRequestValidator
            validator = New OAuth2RequestValidator(_authTicketInfo.authTicket)

            Dim context As Intuit.Ipp.Core.ServiceContext
            context = New Intuit.Ipp.Core.ServiceContext(_authTicketInfo.realmId, Intuit.Ipp.Core.IntuitServicesType.QBO, validator)
            context.IppConfiguration.BaseUrl.Qbo = _queryBaseUrl

            Dim service As New Intuit.Ipp.QueryFilter.QueryService(Of T)(context)

            While True
                Try
                    Dim data = service.ExecuteIdsQuery(queryString).Count
                    Return data

                Catch Ex As Exception
                    If Ex.Message = "429" Then
                        System.Threading.Thread.Sleep(1000)

                        RetryCount = RetryCount + 1
                        If RetryCount > MaxRetry Then
                            Throw Ex
                        End If
                    Else
                        Throw Ex
                    End If
                End Try
            End While

        Catch ex As Exception
            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Returns every matching entity as a List. With no queryTable, one query is run as given. With
    ''' a queryTable, a count decides between a single query, a single query capped at 500, or pages
    ''' of 500. queryString must not already contain StartPosition or MaxResults, since those
    ''' clauses are appended to it.
    ''' </summary>
    Public Function GetList(Of T As IEntity)(ByVal queryString As String, _authTicketInfo As AuthTicketInfo, Optional queryTable As String = "") As List(Of T)

        Dim DataList As New List(Of T)

        Try
            Dim DataItem As IReadOnlyCollection(Of T)

            If String.IsNullOrEmpty(queryTable) Then
                DataItem = getCollection(Of T)(queryString, _authTicketInfo)
                If Not DataItem Is Nothing Then
                    For Each _dataItem In DataItem
                        DataList.Add(_dataItem)
                    Next
                End If
            Else


                'the Preferences table cannot be counted, so it is queried once
                Dim CurrentStartPosition As Integer = 1
                Dim CurrentMaxResults As Integer = 500
                Dim TotalCount As Integer = 0

                ' Preferences is treated as holding exactly one row, so no count query is sent for
                ' it and the plain-query branch below is taken.
                If queryTable = "Preferences" Then
                    'we will assume 1 only
                    TotalCount = 1
                Else
                    ' The count query names only the table. Any filter in queryString is not
                    ' applied to the count, so TotalCount can be larger than the number of rows
                    ' the real query matches.
                    Dim getCountQuery = "SELECT COUNT(*) FROM " + queryTable
                    TotalCount = Me.getCount(Of T)(getCountQuery, _authTicketInfo)
                End If

                ' With 100 or fewer rows, the query is sent unchanged.
                If TotalCount <= 100 Then

                    DataItem = getCollection(Of T)(queryString, _authTicketInfo)
                    If Not DataItem Is Nothing Then
                        For Each _dataItem In DataItem
                            DataList.Add(_dataItem)
                        Next
                    End If

                ElseIf TotalCount <= CurrentMaxResults Then

                    ' Between 101 and 500 rows, one request with " MaxResults 500" appended
                    ' fetches them all.
                    DataItem = getCollection(Of T)(queryString & " MaxResults " & CurrentMaxResults.ToString, _authTicketInfo)
                    If Not DataItem Is Nothing Then
                        For Each _dataItem In DataItem
                            DataList.Add(_dataItem)
                        Next
                    End If
                Else
                    ' Above 500 rows, pages are requested at StartPosition 1, 501, 1001 and so on.
                    ' For example, a TotalCount of 1200 gives three requests, and the loop stops
                    ' when the position reaches 1501, which is past 1200.
                    Do While CurrentStartPosition <= TotalCount
                        DataItem = getCollection(Of T)(queryString & " StartPosition " & CurrentStartPosition.ToString & " MaxResults " & CurrentMaxResults.ToString, _authTicketInfo)
                        If Not DataItem Is Nothing Then
                            For Each _dataItem In DataItem
                                DataList.Add(_dataItem)
                            Next
                        End If

                        CurrentStartPosition = CurrentStartPosition + CurrentMaxResults
                    Loop
                End If


            End If
        Catch ex As Exception
            Throw ex
        End Try

        Return DataList

    End Function

    ''' <summary>
    ''' Answers True only when the query returns exactly one entity. Zero matches, several matches
    ''' or a Nothing result give False. Query errors are rethrown rather than turned into False.
    ''' </summary>
    Public Function IsListItemValid(Of T As IEntity)(ByVal queryString As String, _authTicketInfo As AuthTicketInfo) As Boolean

        Dim DataList As New List(Of T)

        Try

            Dim DataItem As IReadOnlyCollection(Of T)

            DataItem = getCollection(Of T)(queryString, _authTicketInfo)
            If Not DataItem Is Nothing Then
                For Each _dataItem In DataItem
                    DataList.Add(_dataItem)
                Next
            End If

        Catch ex As Exception
            Throw ex

        End Try

        If DataList.Count = 1 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Creates the entity through DataService and returns the copy the service sends back. There is
    ''' no retry, so a "429" surfaces to the caller as an exception.
    ''' </summary>
    Public Function Add(Of T As IEntity)(_authTicketInfo As AuthTicketInfo, entity As T) As T

        Dim addedEntity As T

        Try

            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

            Dim validator As IRequestValidator
            validator = New OAuth2RequestValidator(_authTicketInfo.authTicket)

            Dim context As Intuit.Ipp.Core.ServiceContext
            context = New Intuit.Ipp.Core.ServiceContext(_authTicketInfo.realmId, Intuit.Ipp.Core.IntuitServicesType.QBO, validator)
            context.IppConfiguration.BaseUrl.Qbo = _queryBaseUrl

            Dim service As DataService = New DataService(context)


            addedEntity = service.Add(Of T)(entity)


        Catch ex As Exception
            Throw ex
        End Try

        Return addedEntity

    End Function

    ''' <summary>
    ''' Looks the entity up by the id set on the passed object. It uses the same "429"
    ''' sleep-and-retry rule as getCollection, allowing up to eleven attempts in all.
    ''' </summary>
    Public Function FindByID(Of T As IEntity)(_authTicketInfo As AuthTicketInfo, entity As T) As T

        Dim MaxRetry As Integer = 10
        Dim RetryCount As Integer

        Try
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

            Dim validator As IRequestValidator
            validator = New OAuth2RequestValidator(_authTicketInfo.authTicket)

            Dim context As Intuit.Ipp.Core.ServiceContext
            context = New Intuit.Ipp.Core.ServiceContext(_authTicketInfo.realmId, Intuit.Ipp.Core.IntuitServicesType.QBO, validator)
            context.IppConfiguration.BaseUrl.Qbo = _queryBaseUrl

            Dim service As DataService = New DataService(context)

            While True
                Try
                    Dim DataItem As T = service.FindById(Of T)(entity)
                    Return DataItem

                Catch Ex As Exception
                    If Ex.Message = "429" Then
                        System.Threading.Thread.Sleep(1000)

                        RetryCount = RetryCount + 1
                        If RetryCount > MaxRetry Then
                            Throw Ex
                        End If
                    Else
                        Throw Ex
                    End If
                End Try
            End While

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Downloads the entity's PDF into outFile, overwriting any existing file. An empty byte array
    ''' counts as success, so the loop exits and no file is written.
    ''' </summary>
    Public Sub GetPDF(Of T As IEntity)(_authTicketInfo As AuthTicketInfo, entity As T, outFile As String)

        Dim MaxRetry As Integer = 10
        Dim RetryCount As Integer

        Try
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

            Dim validator As IRequestValidator
            validator = New OAuth2RequestValidator(_authTicketInfo.authTicket)

            Dim context As Intuit.Ipp.Core.ServiceContext
            context = New Intuit.Ipp.Core.ServiceContext(_authTicketInfo.realmId, Intuit.Ipp.Core.IntuitServicesType.QBO, validator)
            context.IppConfiguration.BaseUrl.Qbo = _queryBaseUrl

            Dim service As DataService = New DataService(context)


            Dim PDFBytes As Byte()

            While True
                Try
                    'puts PDF into memory
                    PDFBytes = service.GetPdf(Of T)(entity)

                    If PDFBytes.Length > 0 Then
                        'write the bytes to the file
                        System.IO.File.WriteAllBytes(outFile, PDFBytes)
                    End If
                    ' Leaving the loop here ends the retry cycle after one successful call,
                    ' whether or not a file was written.
                    Exit While
                Catch Ex As Exception
                    If Ex.Message = "429" Then
                        System.Threading.Thread.Sleep(1000)

                        RetryCount = RetryCount + 1
                        If RetryCount > MaxRetry Then
                            Throw Ex
                        End If
                    Else
                        Throw Ex
                    End If
                End Try
            End While


        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Sends the entity to DataService.Update and returns the service's copy. It has no retry, like
    ''' Add and Delete.
    ''' </summary>
    Public Function Update(Of T As IEntity)(_authTicketInfo As AuthTicketInfo, entity As T) As T

        Dim updatedEntity As T

        Try

            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

            Dim validator As IRequestValidator
            validator = New OAuth2RequestValidator(_authTicketInfo.authTicket)

            Dim context As Intuit.Ipp.Core.ServiceContext
            context = New Intuit.Ipp.Core.ServiceContext(_authTicketInfo.realmId, Intuit.Ipp.Core.IntuitServicesType.QBO, validator)
            context.IppConfiguration.BaseUrl.Qbo = _queryBaseUrl

            Dim service As DataService = New DataService(context)


            updatedEntity = service.Update(Of T)(entity)


        Catch ex As Exception
            Throw ex
        End Try

        Return updatedEntity

    End Function


    ''' <summary>
    ''' Sends the entity to DataService.Delete and returns what the service gives back. It has no
    ''' retry.
    ''' </summary>
    Public Function Delete(Of T As IEntity)(_authTicketInfo As AuthTicketInfo, entity As T) As T

        Dim deletedEntity As T

        Try

            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

            Dim validator As IRequestValidator
            validator = New OAuth2RequestValidator(_authTicketInfo.authTicket)

            Dim context As Intuit.Ipp.Core.ServiceContext
            context = New Intuit.Ipp.Core.ServiceContext(_authTicketInfo.realmId, Intuit.Ipp.Core.IntuitServicesType.QBO, validator)
            context.IppConfiguration.BaseUrl.Qbo = _queryBaseUrl

            Dim service As DataService = New DataService(context)


            deletedEntity = service.Delete(Of T)(entity)


        Catch ex As Exception
            Throw ex
        End Try

        Return deletedEntity

    End Function

    ''' <summary>
    ''' Returns the company's single Preferences record. An empty realm id skips the call and
    ''' returns Nothing. Any other outcome that does not yield exactly one record raises an
    ''' exception.
    ''' </summary>
    Public Function GetQBOCompanyPreferences(authTicketInfo As AuthTicketInfo) As Preferences

        Dim returnValue As Preferences
        Dim companyPrefList As New List(Of Preferences)
        returnValue = Nothing

        Try

            If Not String.IsNullOrEmpty(authTicketInfo.realmId) Then

                Dim companyPreferenceListQuery As String = "SELECT * FROM Preferences"

                ' Passing "Preferences" as queryTable sends GetList into the branch that assumes
                ' one row, so no count query is made.
                companyPrefList = Me.GetList(Of Preferences)(companyPreferenceListQuery, authTicketInfo, "Preferences")
                If companyPrefList.Count = 1 Then
                    returnValue = companyPrefList.Item(0)
                Else
                    Throw New Exception("There was an error accessing QuickBooks Online Company Preferences.")
                End If
            End If

        Catch ex As Exception
            ' Every failure, including the count check just above, reaches the caller with this
            ' message. The original exception is kept as InnerException.
            Throw New Exception("There was an error accessing QuickBooks Online Company Preferences.", ex)
        End Try


        Return returnValue

    End Function

    ''' <summary>
    ''' Returns the company's single CompanyInfo record, using the same rules as
    ''' GetQBOCompanyPreferences. The difference is that "CompanyInfo" is counted with a COUNT(*)
    ''' query before it is fetched.
    ''' </summary>
    Public Function GetQBOCompanyInfo(_authTicketInfo As AuthTicketInfo) As CompanyInfo

        Dim returnValue As CompanyInfo
        Dim companyInfoList As New List(Of CompanyInfo)
        returnValue = Nothing

        Try
            If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then

                Dim companyInfoListQuery As String = "SELECT * FROM CompanyInfo"

                companyInfoList = Me.GetList(Of CompanyInfo)(companyInfoListQuery, _authTicketInfo, "CompanyInfo")
                If companyInfoList.Count = 1 Then
                    returnValue = companyInfoList.Item(0)
                Else
                    Throw New Exception("There was an error accessing QuickBooks Online Company Info.")
                End If
            End If
        Catch ex As Exception
            Throw New Exception("There was an error accessing QuickBooks Online Company Info.", ex)
        End Try

        Return returnValue

    End Function

#End Region

    ''' <summary>
    ''' Trades the refresh token for a new token pair and writes both into the passed object.
    ''' AuthTicketInfo is a class, so every holder of that same instance sees the new tokens, and
    ''' the returned value is that same instance.
    ''' </summary>
    Public Async Function refreshToken(_authTicketInfo As AuthTicketInfo) As Task(Of AuthTicketInfo)

        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

        Dim oauthClient As New OAuth2Client(_clientId, _clientSecret, _redirectURL, _environment)
        'Call RefreshToken for the current RefreshToken
        Dim refreshTokenResponse As TokenResponse = Await oauthClient.RefreshTokenAsync(_authTicketInfo.refreshToken)

        _authTicketInfo.authTicket = refreshTokenResponse.AccessToken
        _authTicketInfo.refreshToken = refreshTokenResponse.RefreshToken

        'We will need to update _authTicketInfo.refreshToken if it changed, else the program will break
        Return _authTicketInfo

    End Function

    ''' <summary>
    ''' Chooses between refresh and full login. Refresh is tried only when the refresh token, the
    ''' realm id and the access token are all non-empty. If any of them is empty, a fresh login runs
    ''' in the helper's configured environment.
    ''' </summary>
    Public Async Function getAuthTicketInfo(_authTicketInfo As AuthTicketInfo) As Task(Of AuthTicketInfo)

        Try
            If (Not String.IsNullOrEmpty(_authTicketInfo.refreshToken) _
                AndAlso Not String.IsNullOrEmpty(_authTicketInfo.realmId) _
                AndAlso Not String.IsNullOrEmpty(_authTicketInfo.authTicket)) Then

                _authTicketInfo = Await getAuthTicketInfoFromReferesh(_authTicketInfo)

            Else
                _authTicketInfo = Await getAuthTicketInfoFromLogin(_environment)
            End If

        Catch ex As Exception
            Throw ex
        End Try

        Return _authTicketInfo

    End Function

    ''' <summary>
    ''' Tries a token refresh first. If the refresh token is empty, or the refresh fails with a
    ''' message containing "Unauthorized", it falls back to the Chrome login and returns that new
    ''' ticket. Any other refresh error is rethrown.
    ''' </summary>
    Public Async Function getAuthTicketInfoFromReferesh(_authTicketInfo As AuthTicketInfo) As Task(Of AuthTicketInfo)

        Dim _forceLogin As Boolean = False

        'Try Refresh
        If String.IsNullOrEmpty(_authTicketInfo.refreshToken) Then
            _forceLogin = True
        Else
            Try
                Return Await refreshToken(_authTicketInfo)
            Catch ex As Exception
                If ex.Message.IndexOf("Unauthorized") >= 0 Then
                    _forceLogin = True
                Else
                    Throw ex
                End If
            End Try
        End If
        'Refresh Failed Get AuthTicket
        If _forceLogin = True Then
            ' The login result replaces the passed ticket, so the new realm id and tokens come
            ' back to the caller. The caller's original object keeps its old values.
            _authTicketInfo = Await loginWebChromeAsync()
        End If

        Return _authTicketInfo

    End Function

    'we dont need global auth ticket, we can pass it on to this function
    Public Async Function getAuthTicketInfoFromLogin(qboEnvironment As String) As Task(Of AuthTicketInfo)

        ' Builds a second helper with the same credentials and URLs but with the given
        ' environment, so a login can target another environment without changing this instance.
        Dim QBOClient As New QBOnlineHelper(_clientId, _clientSecret, _redirectURL, qboEnvironment, _queryBaseUrl, _termsOfServiceUrl, _dataPrivacyUrl)
        Return Await QBOClient.loginWebChromeAsync()

    End Function

End Class
