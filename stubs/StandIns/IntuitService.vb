' Stand-in for the QuickBooks Online service and the SDK classes that reach it (Intuit.Ipp.Core,
' .Security, .QueryFilter, .DataService). Each company (realm) is one JSON file, <realm>.json, in the
' folder given by ServiceContext.IppConfiguration.BaseUrl.Qbo. Queries, Add, Update, Delete,
' FindById and GetPdf are answered from that file. Add refuses, as the service does, a sales document
' whose customer or line item is unknown, a bill whose vendor is unknown, and a vendor without a name.
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Intuit.Ipp.Core
Imports Intuit.Ipp.Data
Imports Intuit.Ipp.Security
Imports Newtonsoft.Json

Namespace Intuit.Ipp.Core

    Public Enum IntuitServicesType
        QBO
    End Enum

    Public Class BaseUrl
        Public Property Qbo As String
    End Class

    Public Class IppConfiguration
        Public Property BaseUrl As BaseUrl = New BaseUrl()
    End Class

    Public Class ServiceContext

        Public Sub New(realmId As String, serviceType As IntuitServicesType, requestValidator As IRequestValidator)
            Me.RealmId = realmId
            Me.RequestValidator = requestValidator
        End Sub

        Public ReadOnly Property RealmId As String
        Public ReadOnly Property RequestValidator As IRequestValidator
        Public ReadOnly Property IppConfiguration As IppConfiguration = New IppConfiguration()

    End Class

End Namespace

Namespace Intuit.Ipp.Security

    Public Interface IRequestValidator
    End Interface

    Public Class OAuth2RequestValidator
        Implements IRequestValidator

        Public Sub New(accessToken As String)
            Me.AccessToken = accessToken
        End Sub

        Public ReadOnly Property AccessToken As String

    End Class

End Namespace

Namespace Intuit.Ipp.QueryFilter

    Public Class QueryService(Of T)

        Private ReadOnly _context As ServiceContext

        Public Sub New(context As ServiceContext)
            _context = context
        End Sub

        Public Function ExecuteIdsQuery(queryText As String) As ReadOnlyCollection(Of T)
            Using company = StandIns.QboCompany.Open(_context, False)
                Return New ReadOnlyCollection(Of T)(company.Query(queryText).Cast(Of T)().ToList())
            End Using
        End Function

    End Class

End Namespace

Namespace Intuit.Ipp.DataService

    Public Class DataService

        Private ReadOnly _context As ServiceContext

        Public Sub New(context As ServiceContext)
            _context = context
        End Sub

        Public Function Add(Of T As IEntity)(entity As T) As T
            Using company = StandIns.QboCompany.Open(_context, True)
                Return CType(company.Add(entity), T)
            End Using
        End Function

        Public Function Update(Of T As IEntity)(entity As T) As T
            Using company = StandIns.QboCompany.Open(_context, True)
                Return CType(company.Update(entity), T)
            End Using
        End Function

        Public Function Delete(Of T As IEntity)(entity As T) As T
            Using company = StandIns.QboCompany.Open(_context, True)
                Return CType(company.Delete(entity), T)
            End Using
        End Function

        Public Function FindById(Of T As IEntity)(entity As T) As T
            Using company = StandIns.QboCompany.Open(_context, False)
                Return CType(company.Find(entity), T)
            End Using
        End Function

        Public Function GetPdf(Of T As IEntity)(entity As T) As Byte()
            Using company = StandIns.QboCompany.Open(_context, False)
                Return StandIns.QboCompany.Pdf(company.Find(entity))
            End Using
        End Function

    End Class

End Namespace

Namespace StandIns

    ''' <summary>One company file of the QuickBooks Online stand-in, opened for one call.</summary>
    Public NotInheritable Class QboCompany
        Implements IDisposable

        Private Shared ReadOnly Json As New JsonSerializerSettings With {
            .TypeNameHandling = TypeNameHandling.Auto,
            .Formatting = Formatting.Indented,
            .DateFormatString = "yyyy-MM-ddTHH:mm:ss",
            .ContractResolver = New Serialization.DefaultContractResolver With {.IgnoreIsSpecifiedMembers = True}}
        ' Keep every field (IgnoreIsSpecifiedMembers): the SDK's ...Specified flags only matter on the wire.

        Private Shared ReadOnly Gate As New Object()

        Public Class Data
            Public Property NextId As Integer = 1
            Public Property Tables As Dictionary(Of String, List(Of IEntity)) =
                New Dictionary(Of String, List(Of IEntity))(StringComparer.OrdinalIgnoreCase)
        End Class

        Private ReadOnly _file As String
        Private ReadOnly _write As Boolean
        Private ReadOnly _data As Data

        Private Sub New(file As String, write As Boolean, data As Data)
            _file = file
            _write = write
            _data = data
        End Sub

        ''' <summary>The company file of a realm in a stand-in folder.</summary>
        Public Shared Function FileOf(folder As String, realmId As String) As String
            Return Path.Combine(If(folder, ""), realmId & ".json")
        End Function

        ''' <summary>Creates an empty company in the folder (used to make companies for tries and tests).</summary>
        Public Shared Sub Create(folder As String, realmId As String)
            Directory.CreateDirectory(folder)
            File.WriteAllText(FileOf(folder, realmId), JsonConvert.SerializeObject(New Data(), Json))
        End Sub

        Public Shared Function Open(context As ServiceContext, write As Boolean) As QboCompany
            Dim token = TryCast(context.RequestValidator, OAuth2RequestValidator)?.AccessToken
            If String.IsNullOrEmpty(token) Then Throw New System.Exception("Unauthorized: no access token (401)")
            ' BaseUrl.Qbo is read here as a folder holding one <realm>.json file per company, not
            ' as the web address of the service that the SDK sends its requests to.
            Dim companyFile = FileOf(context.IppConfiguration.BaseUrl.Qbo, context.RealmId)
            Monitor.Enter(Gate)
            Try
                ' Any non-empty access token opens the company, whatever its age or origin, while
                ' the service answers 401 to tokens it did not issue or that have expired.
                If String.IsNullOrEmpty(context.RealmId) OrElse Not File.Exists(companyFile) Then
                    Throw New System.Exception("Unauthorized: company " & context.RealmId & " was not found (401)")
                End If
                Dim stored = JsonConvert.DeserializeObject(Of Data)(File.ReadAllText(companyFile), Json)
                stored.Tables = New Dictionary(Of String, List(Of IEntity))(stored.Tables, StringComparer.OrdinalIgnoreCase)
                Return New QboCompany(companyFile, write, stored)
            Catch
                Monitor.Exit(Gate)
                Throw
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Try
                If _write Then File.WriteAllText(_file, JsonConvert.SerializeObject(_data, Json))
            Finally
                Monitor.Exit(Gate)
            End Try
        End Sub

        Private Function Table(name As String) As List(Of IEntity)
            Dim rows As List(Of IEntity) = Nothing
            If Not _data.Tables.TryGetValue(name, rows) Then
                rows = New List(Of IEntity)()
                _data.Tables(name) = rows
            End If
            Return rows
        End Function

        Private Shared Function Copy(Of T)(entity As T) As T
            Return CType(JsonConvert.DeserializeObject(JsonConvert.SerializeObject(entity, GetType(IEntity), Json), GetType(IEntity), Json), T)
        End Function

        ' ---- queries ----

        Private Shared ReadOnly QueryPattern As New Regex(
            "^\s*select\s+(?<what>\*|count\s*\(\s*\*\s*\))\s+from\s+(?<table>\w+)(?:\s+where\s+(?<where>.*?))?" &
            "(?:\s+startposition\s+(?<start>\d+))?(?:\s+maxresults\s+(?<max>\d+))?\s*$",
            RegexOptions.IgnoreCase Or RegexOptions.Singleline)

        ''' <summary>
        ''' Only =, &gt;= and &lt;= joined by AND are understood, and anything else, such as &lt;,
        ''' &gt;, LIKE, IN or ORDERBY, which the service's query language accepts, ends in
        ''' QueryParserError here.
        ''' </summary>
        Private Shared ReadOnly CondPattern As New Regex(
            "^\s*(?<field>\w+)\s*(?<op>>=|<=|=)\s*(?:'(?<text>(?:\\'|[^'])*)'|(?<word>\w+))\s*(?:and\b|$)",
            RegexOptions.IgnoreCase)

        Public Function Query(queryText As String) As IList
            Dim m = QueryPattern.Match(If(queryText, ""))
            If Not m.Success Then Throw New System.Exception("QueryParserError: " & queryText)
            Dim rows As IEnumerable(Of IEntity) = Table(m.Groups("table").Value)
            Dim where = m.Groups("where").Value
            While where.Trim().Length > 0
                Dim c = CondPattern.Match(where)
                If Not c.Success Then Throw New System.Exception("QueryParserError: " & queryText)
                Dim field = c.Groups("field").Value
                Dim op = c.Groups("op").Value
                Dim literal = If(c.Groups("text").Success, c.Groups("text").Value.Replace("\'", "'"), c.Groups("word").Value)
                rows = rows.Where(Function(r) Matches(r, field, op, literal)).ToList()
                where = where.Substring(c.Length)
            End While
            Dim found = rows.ToList()
            If m.Groups("what").Value <> "*" Then
                Dim entityType = If(Type.GetType("Intuit.Ipp.Data." & m.Groups("table").Value, False, True), GetType(IntuitEntity))
                Return found.Select(Function(row) Activator.CreateInstance(entityType)).ToList()
            End If
            Dim start = If(m.Groups("start").Success, Integer.Parse(m.Groups("start").Value), 1)
            Dim max = If(m.Groups("max").Success, Integer.Parse(m.Groups("max").Value), Integer.MaxValue)
            ' Without MAXRESULTS every matching row comes back, whereas the service returns 100
            ' rows by default and at most 1000 per query.
            Return found.Skip(Math.Max(start, 1) - 1).Take(max).Select(Function(row) Copy(row)).ToList()
        End Function

        Private Shared Function Matches(row As IEntity, field As String, op As String, literal As String) As Boolean
            Dim prop = row.GetType().GetProperty(field, Reflection.BindingFlags.IgnoreCase Or
                Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
            If prop Is Nothing Then Throw New System.Exception("QueryValidationError: property " & field & " is not queryable")
            Dim value = prop.GetValue(row)
            Dim cmp As Integer
            If TypeOf value Is DateTime Then
                cmp = CDate(value).Date.CompareTo(DateTime.ParseExact(literal, "yyyy-MM-dd", CultureInfo.InvariantCulture))
            ElseIf TypeOf value Is Boolean Then
                Return op = "=" AndAlso CBool(value) = Boolean.Parse(literal)
            ElseIf TypeOf value Is [Enum] Then
                Return op = "=" AndAlso String.Equals(value.ToString(), literal.Replace(" ", ""), StringComparison.OrdinalIgnoreCase)
            ElseIf TypeOf value Is ReferenceType Then
                cmp = String.Compare(DirectCast(value, ReferenceType).Value, literal, StringComparison.OrdinalIgnoreCase)
            Else
                cmp = String.Compare(value?.ToString(), literal, StringComparison.OrdinalIgnoreCase)
            End If
            Return If(op = "=", cmp = 0, If(op = ">=", cmp >= 0, cmp <= 0))
        End Function

        ' ---- writes ----

        Private Function TableOf(entity As IEntity) As List(Of IEntity)
            Return Table(entity.GetType().Name)
        End Function

        Private Function Stored(entity As IEntity) As IntuitEntity
            Dim id = TryCast(entity, IntuitEntity)?.Id
            Dim row = TableOf(entity).Cast(Of IntuitEntity)().FirstOrDefault(Function(e) e.Id = id)
            If row Is Nothing Then Throw New System.Exception("Object Not Found: " & entity.GetType().Name & " " & id)
            Return row
        End Function

        Public Function Add(entity As IEntity) As IEntity
            Dim row = Copy(DirectCast(entity, IntuitEntity))
            row.Id = _data.NextId.ToString(CultureInfo.InvariantCulture)
            _data.NextId += 1
            row.SyncToken = "0"
            If TypeOf row Is Transaction Then
                Dim txn = DirectCast(row, Transaction)
                txn.Line = If(txn.Line, New Line() {})
                If String.IsNullOrEmpty(txn.DocNumber) AndAlso TypeOf row Is SalesTransaction Then
                    txn.DocNumber = (1000 + TableOf(row).Count + 1).ToString(CultureInfo.InvariantCulture)
                End If
                If TypeOf row IsNot Payment AndAlso TypeOf row IsNot JournalEntry Then
                    txn.TotalAmt = txn.Line.Where(Function(l) l.DetailType <> LineDetailTypeEnum.DescriptionOnly).Sum(Function(l) l.Amount)
                    txn.TotalAmtSpecified = True
                End If
                If TypeOf row Is SalesTransaction Then
                    NameRef(DirectCast(row, SalesTransaction).CustomerRef, "Customer")
                    For Each detail In txn.Line.Select(Function(l) TryCast(l.AnyIntuitObject, SalesItemLineDetail)).Where(Function(d) d?.ItemRef IsNot Nothing)
                        NameRef(detail.ItemRef, "Item")
                    Next
                End If
                If TypeOf row Is Payment Then NameRef(DirectCast(row, Payment).CustomerRef, "Customer")
                If TypeOf row Is Bill Then NameRef(DirectCast(row, Bill).VendorRef, "Vendor")
            End If
            If TypeOf row Is Vendor AndAlso String.IsNullOrWhiteSpace(DirectCast(row, Vendor).DisplayName) Then
                Throw New System.Exception("Required param missing: Vendor DisplayName")
            End If
            TableOf(row).Add(row)
            Return Copy(row)
        End Function

        Private Sub NameRef(reference As ReferenceType, tableName As String)
            If reference Is Nothing OrElse Not String.IsNullOrEmpty(reference.name) Then Return
            Dim row = Table(tableName).Cast(Of IntuitEntity)().FirstOrDefault(Function(e) e.Id = reference.Value)
            If row Is Nothing Then Throw New System.Exception("Invalid Reference Id: " & tableName & " " & reference.Value)
            reference.name = If(TryCast(row, Vendor)?.DisplayName, If(TryCast(row, Customer)?.FullyQualifiedName, TryCast(row, Item)?.FullyQualifiedName))
        End Sub

        Public Function Update(entity As IEntity) As IEntity
            Dim old = Stored(entity)
            ' The stored row is replaced whole even when the entity is marked sparse, where the
            ' service would change only the fields that were sent.
            Dim row = Copy(DirectCast(entity, IntuitEntity))
            If row.SyncToken <> old.SyncToken Then Throw New System.Exception("Stale Object Error: SyncToken " & row.SyncToken)
            row.SyncToken = (Integer.Parse(old.SyncToken, CultureInfo.InvariantCulture) + 1).ToString(CultureInfo.InvariantCulture)
            Dim rows = TableOf(entity)
            rows(rows.IndexOf(old)) = row
            Return Copy(row)
        End Function

        ''' <summary>
        ''' Rows of any table are removed outright, lists included, while the service deletes
        ''' transactions but refuses to delete list entities such as Vendor, Customer or Item, which
        ''' are made inactive instead.
        ''' </summary>
        Public Function Delete(entity As IEntity) As IEntity
            Dim old = Stored(entity)
            TableOf(entity).Remove(old)
            Return old
        End Function

        Public Function Find(entity As IEntity) As IEntity
            Return Copy(Stored(entity))
        End Function

        ''' <summary>A plain one-page PDF that lists the entity's fields.</summary>
        Public Shared Function Pdf(entity As IEntity) As Byte()
            ' The service renders the printed form of sales documents only; here any stored entity
            ' yields a Courier page listing at most the first 60 lines of its JSON.
            Dim text = JsonConvert.SerializeObject(entity, Formatting.Indented).Split(ControlChars.Lf).Take(60).
                Select(Function(l) "(" & l.TrimEnd().Replace("\", "\\").Replace("(", "\(").Replace(")", "\)") & ") Tj T*")
            Dim content = "BT /F1 9 Tf 11 TL 36 806 Td " & String.Join(" ", text) & " ET"
            Dim objects = {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Contents 4 0 R /Resources << /Font << /F1 5 0 R >> >> >>",
                "<< /Length " & Encoding.ASCII.GetByteCount(content) & " >>" & vbLf & "stream" & vbLf & content & vbLf & "endstream",
                "<< /Type /Font /Subtype /Type1 /BaseFont /Courier >>"}
            Dim document As New StringBuilder("%PDF-1.4" & vbLf)
            Dim offsets As New List(Of Integer)()
            For i = 0 To objects.Length - 1
                offsets.Add(Encoding.ASCII.GetByteCount(document.ToString()))
                document.Append(i + 1).Append(" 0 obj" & vbLf).Append(objects(i)).Append(vbLf & "endobj" & vbLf)
            Next
            Dim xref = Encoding.ASCII.GetByteCount(document.ToString())
            document.Append("xref" & vbLf & "0 ").Append(objects.Length + 1).Append(vbLf & "0000000000 65535 f " & vbLf)
            For Each o In offsets
                document.Append(o.ToString("D10")).Append(" 00000 n " & vbLf)
            Next
            document.Append("trailer" & vbLf & "<< /Size ").Append(objects.Length + 1).Append(" /Root 1 0 R >>" & vbLf & "startxref" & vbLf).Append(xref).Append(vbLf & "%%EOF" & vbLf)
            Return Encoding.ASCII.GetBytes(document.ToString())
        End Function

    End Class

End Namespace
