' Holds the application's shared state (the QuickBooks Online connection and realm IDs, folder and
' log paths, settings, Meadow API access and the processing flags), plus a few helpers that read
' or fill it. EstablishFoldersAndFiles has to run first, because it sets logFolder, which
' DeleteOldLogs reads. ConnectToQBO expects _qBOnlineHelper, _authTicketInfo, appSettings and
' strXMLAppSettingsFullFileName to be set before it is called. CheckWebAddress tests whether a URL
' answers, ConvertToUncPath rewrites a mapped network drive letter as its share path, and
' CompareObjects compares two objects property by property through reflection.
Imports System.Management
Imports System.IO
Imports Intuit.Ipp.Data
Imports System.Reflection
Imports System.Xml.Serialization
Imports MeadowAPIHelper
Imports APIHelper.CheckinClass

Module AppMethodHelper

    Public Const PRODID As String = "57"
    Public Const EXCELMAPID As String = "56"
    ''' <summary>
    ''' DeleteOldLogs takes a parameter of the same name, so inside that method this constant is
    ''' shadowed and the caller's value is used.
    ''' </summary>
    Public Const LogFileRetention = 30
    Public qboConnection As QBOConnection
    Public qboEnvironment As String
    Public checkedIn As Boolean
    Public qbPathAndFileName As String
    Public QBORealmID As String
    Public ActiveQBORealmID As String
    Friend _authTicketInfo As QBOnlineHelper.QBOnlineHelper.AuthTicketInfo
    Friend _qBOnlineHelper As QBOnlineHelper.QBOnlineHelper
    Friend qboFileInfoList As List(Of QBFileInfo)
    Public qbCompName As String
    Public baseFolder, appFolder, logFolder, localAppFolder As String
    Public logFile, logErrorFile As String
    Public appSharedUNCLocation As String
    Public strXMLAppSettingsFullFileName As String
    Public appSettings As AppSettings
    '-Meadow API
    Public MeadowAPI As MeadowAPI
    Public MeadowAdultMedicalGroupByList As List(Of String)
    Public isTestWebAPI As Boolean = False
    Public demoLocation As String = ""
    Public releaseNotesURL As String = ""
    Public isQBOSandbox As Boolean = False
    Public adjustLocalTime As Integer = 0
    Public useCurrentOpenQBFile As Boolean = False
    Public QBApp As String = "Meadow to QBO"
    Public processingBills As Boolean = True
    Public processingVendorCredits As Boolean = False
    Public processingCashDrop As Boolean = False
    Public processingInvAdjustment As Boolean = False
    Public isMeadowSandbox As Boolean = False

    ''' <summary>
    ''' Returns True only when the request finishes without an exception. A null or empty URL
    ''' returns False, and so does any thrown error, such as a failed lookup or an HTTP error status
    ''' that makes GetResponse throw.
    ''' </summary>
    Public Function CheckWebAddress(ByVal URL As String) As Boolean
        Try

            CheckWebAddress = True

            If Not String.IsNullOrEmpty(URL) Then
                Dim _URLRequest As System.Net.WebRequest = Net.WebRequest.Create(URL)
                Dim response As System.Net.WebResponse = _URLRequest.GetResponse
                response.Close()


            Else
                CheckWebAddress = False
            End If

        Catch ex As Exception

            CheckWebAddress = False

        End Try

    End Function

    Function ConvertToUncPath(ByVal filePath As String) As String

        ' GetPathRoot of a path like "Z:\dir\f.txt" gives "Z:\", and removing the backslash leaves
        ' "Z:", the same form as the WMI Caption value it is compared with.
        Dim localPath As String = Path.GetPathRoot(filePath).Replace("\", "")
        Dim uncPath As String = localPath

        Dim objQuery = New ObjectQuery("select * from Win32_LogicalDisk")
        Using mgtSearch = New ManagementObjectSearcher(objQuery)
            For Each LogicalDisk As ManagementObject In mgtSearch.Get()
                ' In Win32_LogicalDisk, DriveType 4 marks a network drive, so local drives never
                ' match and keep their letter.
                If LogicalDisk("DriveType").ToString = "4" Then
                    If localPath = LogicalDisk.Item("Caption").ToString Then
                        uncPath = LogicalDisk("ProviderName").ToString
                        Exit For
                    End If
                End If
            Next
        End Using

        ' When no network drive matches, uncPath still equals localPath, so the path comes back
        ' unchanged. When a match is found, the drive letter is swapped for the drive's provider
        ' name, which is its share path.
        Return filePath.Replace(localPath, uncPath)
    End Function

    ''' <summary>
    ''' Reads each public property of source1's type from both objects and stops at the first
    ''' difference. If either object is Nothing, no comparison is made and the result stays True.
    ''' Any exception, for example when source2 lacks a property of source1's type, gives False.
    ''' Properties named in excludeList are skipped.
    ''' </summary>
    Public Function CompareObjects(ByVal source1 As Object, ByVal source2 As Object, Optional ByVal excludeList As List(Of String) = Nothing) As Boolean

        Dim isSame As Boolean = True

        Try

            If Not source1 Is Nothing AndAlso Not source2 Is Nothing Then
                If excludeList Is Nothing Then excludeList = New List(Of String)
                Dim sourceType As Type = source1.GetType()

                Dim pis As PropertyInfo() = sourceType.GetProperties()
                For Each pi As PropertyInfo In pis
                    Dim propertyName As String = pi.Name
                    If Not excludeList.Contains(propertyName) Then

                        ' Pair-typed properties are compared by their Key and Value through late
                        ' binding, rather than by comparing the pair objects themselves.
                        If pi.PropertyType.Name.Contains("KeyValuePair") Then
                            If pi.GetValue(source1, Nothing).Key <> pi.GetValue(source2, Nothing).Key Or pi.GetValue(source1, Nothing).Value <> pi.GetValue(source2, Nothing).Value Then
                                isSame = False
                                Exit For
                            End If

                        ElseIf pi.PropertyType.Name = "KVP" Then

                            If pi.GetValue(source1, Nothing).Key <> pi.GetValue(source2, Nothing).Key Or pi.GetValue(source1, Nothing).Value <> pi.GetValue(source2, Nothing).Value Then
                                isSame = False
                                Exit For
                            End If

                        Else

                            If pi.GetValue(source1, Nothing) <> pi.GetValue(source2, Nothing) Then
                                isSame = False
                                Exit For
                            End If
                        End If
                    End If
                Next

            End If

        Catch ex As Exception
            isSame = False
        End Try

        Return isSame

    End Function

    ''' <summary>
    ''' The cutoff is the calendar date of Now minus the retention days. A file is deleted only if
    ''' its creation date falls strictly before that cutoff. With a retention of 30, a file created
    ''' 31 days ago is deleted, while one created exactly 30 days ago is kept. baseFileName is used
    ''' as a GetFiles search pattern, so it can hold wildcards.
    ''' </summary>
    Public Sub DeleteOldLogs(ByVal logFileName As String, ByVal baseFileName As String, ByVal LogFileRetention As Integer)


        Dim DeleteOlderThanDate As Date = Now
        DeleteOlderThanDate = DeleteOlderThanDate.AddDays(-LogFileRetention)
        Dim retentionStartDate As Date = DeleteOlderThanDate.Date
        Dim logDirectory As New DirectoryInfo(logFolder)

        CommonMethod.LogEntry(logFileName, "Deleting " & baseFileName & " files older than " & retentionStartDate.ToShortDateString, False)

        For Each inFile As FileInfo In logDirectory.GetFiles(baseFileName)
            DeleteOlderThanDate = inFile.CreationTime

            If DeleteOlderThanDate.Date < retentionStartDate Then
                CommonMethod.LogEntry(logFileName, "   " & inFile.Name & " deleted", False)
                File.Delete(inFile.FullName)
            End If
        Next

    End Sub

    Sub EstablishFoldersAndFiles()
        '    sets global variables for base and common app's folders, logs folder, and log files full file names

        If My.Settings.CommonDataFolder Is Nothing OrElse String.IsNullOrEmpty(My.Settings.CommonDataFolder) Then

            ' On the first run, the folder defaults to
            ' CommonApplicationData\CompanyName\ProductName, and the setting is saved so that
            ' later runs take the Else branch.
            baseFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), My.Application.Info.CompanyName)
            appFolder = Path.Combine(baseFolder, My.Application.Info.ProductName)
            My.Settings.CommonDataFolder = appFolder
            My.Settings.Save()

        Else

            ' Once the setting exists, baseFolder and appFolder point to the same folder.
            baseFolder = My.Settings.CommonDataFolder
            appFolder = My.Settings.CommonDataFolder

        End If

        logFolder = Path.Combine(appFolder, "Logs")

        If Not String.IsNullOrEmpty(My.Settings.CommonDataFolder) Then

            If Not My.Computer.FileSystem.DirectoryExists(baseFolder) Then
                My.Computer.FileSystem.CreateDirectory(baseFolder)
            End If

            If Not My.Computer.FileSystem.DirectoryExists(appFolder) Then
                My.Computer.FileSystem.CreateDirectory(appFolder)
            End If

            If Not My.Computer.FileSystem.DirectoryExists(logFolder) Then
                My.Computer.FileSystem.CreateDirectory(logFolder)
            End If

        End If

        ' The yyyyMMdd stamp gives one processing log and one error log per day.
        logFile = logFolder & "\Processing_" & DateTime.Now.ToString("yyyyMMdd") & ".Log"
        logErrorFile = logFolder & "\Processing_Error_" & DateTime.Now.ToString("yyyyMMdd") & ".Log"

    End Sub

    ''' <summary>
    ''' Refreshes the auth ticket, records its realm ID, and copies the new tokens into the single
    ''' element of query. It then saves qboFileInfoList into the settings file. The tokens reach the
    ''' saved file only if that element is also in qboFileInfoList.
    ''' </summary>
    Public Async Function ConnectToQBO(qboFileInfoList As List(Of QBFileInfo), query As IEnumerable(Of QBFileInfo)) As Task

        Try

            'update the authorization processing
            _authTicketInfo = Await _qBOnlineHelper.getAuthTicketInfo(_authTicketInfo)
            QBORealmID = _authTicketInfo.realmId

            ' Single throws when query holds zero or several elements. That lands in the Catch,
            ' which shows the message and clears QBORealmID.
            query.Single.RefreshToken = _authTicketInfo.refreshToken
            query.Single.AuthTicket = _authTicketInfo.authTicket

            appSettings.QBOFileInfoList = qboFileInfoList
            appSettings.Save(strXMLAppSettingsFullFileName)

        Catch ex1 As Exception

            Dim exErrorMessage As String = "There was an error accessing QuickBooks Online " & vbLf & vbLf & ex1.Message
            If Not ex1.InnerException Is Nothing AndAlso Not String.IsNullOrEmpty(ex1.InnerException.Message) Then
                exErrorMessage &= vbLf & vbLf & "Inner Exception: " & ex1.InnerException.Message
            End If

            MessageBox.Show(exErrorMessage, "File Selection", MessageBoxButtons.OK)
            ' An empty QBORealmID is left behind after any failure in the Try, such as a failed
            ' ticket refresh or save.
            QBORealmID = ""

        End Try

    End Function



End Module
