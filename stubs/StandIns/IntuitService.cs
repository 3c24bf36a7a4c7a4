// Stand-in for the QuickBooks Online service and the SDK classes that reach it (Intuit.Ipp.Core,
// .Security, .QueryFilter, .DataService). Each company (realm) is one JSON file, <realm>.json, in the
// folder given by ServiceContext.IppConfiguration.BaseUrl.Qbo. Queries, Add, Update, Delete,
// FindById and GetPdf are answered from that file.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using Intuit.Ipp.Core;
using Intuit.Ipp.Data;
using Intuit.Ipp.Security;
using Newtonsoft.Json;

namespace Intuit.Ipp.Core
{
    public enum IntuitServicesType { QBO }

    public class BaseUrl { public string Qbo { get; set; } }

    public class IppConfiguration { public BaseUrl BaseUrl { get; set; } = new BaseUrl(); }

    public class ServiceContext
    {
        public ServiceContext(string realmId, IntuitServicesType serviceType, IRequestValidator requestValidator)
        {
            RealmId = realmId;
            RequestValidator = requestValidator;
        }

        public string RealmId { get; }
        public IRequestValidator RequestValidator { get; }
        public IppConfiguration IppConfiguration { get; } = new IppConfiguration();
    }
}

namespace Intuit.Ipp.Security
{
    public interface IRequestValidator { }

    public class OAuth2RequestValidator : IRequestValidator
    {
        public OAuth2RequestValidator(string accessToken) { AccessToken = accessToken; }
        public string AccessToken { get; }
    }
}

namespace Intuit.Ipp.QueryFilter
{
    public class QueryService<T>
    {
        private readonly ServiceContext _context;
        public QueryService(ServiceContext context) { _context = context; }

        public ReadOnlyCollection<T> ExecuteIdsQuery(string query)
        {
            using (var company = StandIns.QboCompany.Open(_context, false))
            {
                return new ReadOnlyCollection<T>(company.Query(query).Cast<T>().ToList());
            }
        }
    }
}

namespace Intuit.Ipp.DataService
{
    public class DataService
    {
        private readonly ServiceContext _context;
        public DataService(ServiceContext context) { _context = context; }

        public T Add<T>(T entity) where T : IEntity
        {
            using (var company = StandIns.QboCompany.Open(_context, true)) return (T)company.Add(entity);
        }

        public T Update<T>(T entity) where T : IEntity
        {
            using (var company = StandIns.QboCompany.Open(_context, true)) return (T)company.Update(entity);
        }

        public T Delete<T>(T entity) where T : IEntity
        {
            using (var company = StandIns.QboCompany.Open(_context, true)) return (T)company.Delete(entity);
        }

        public T FindById<T>(T entity) where T : IEntity
        {
            using (var company = StandIns.QboCompany.Open(_context, false)) return (T)company.Find(entity);
        }

        public byte[] GetPdf<T>(T entity) where T : IEntity
        {
            using (var company = StandIns.QboCompany.Open(_context, false))
                return StandIns.QboCompany.Pdf(company.Find(entity));
        }
    }
}

namespace StandIns
{
    /// <summary>One company file of the QuickBooks Online stand-in, opened for one call.</summary>
    public sealed class QboCompany : IDisposable
    {
        private static readonly JsonSerializerSettings Json = new JsonSerializerSettings
        {
            TypeNameHandling = TypeNameHandling.Auto,
            Formatting = Formatting.Indented,
            DateFormatString = "yyyy-MM-ddTHH:mm:ss",
            // Keep every field: the SDK's ...Specified flags only matter on the wire.
            ContractResolver = new Newtonsoft.Json.Serialization.DefaultContractResolver { IgnoreIsSpecifiedMembers = true }
        };

        private static readonly object Gate = new object();

        public class Data
        {
            public int NextId { get; set; } = 1;
            public Dictionary<string, List<IEntity>> Tables { get; set; } =
                new Dictionary<string, List<IEntity>>(StringComparer.OrdinalIgnoreCase);
        }

        private readonly string _file;
        private readonly bool _write;
        private readonly Data _data;

        private QboCompany(string file, bool write, Data data) { _file = file; _write = write; _data = data; }

        /// <summary>The company file of a realm in a stand-in folder.</summary>
        public static string FileOf(string folder, string realmId) => Path.Combine(folder ?? "", realmId + ".json");

        /// <summary>Creates an empty company in the folder (used to make companies for tries and tests).</summary>
        public static void Create(string folder, string realmId)
        {
            Directory.CreateDirectory(folder);
            File.WriteAllText(FileOf(folder, realmId), JsonConvert.SerializeObject(new Data(), Json));
        }

        public static QboCompany Open(ServiceContext context, bool write)
        {
            var token = (context.RequestValidator as OAuth2RequestValidator)?.AccessToken;
            if (string.IsNullOrEmpty(token))
                throw new System.Exception("Unauthorized: no access token (401)");
            var file = FileOf(context.IppConfiguration.BaseUrl.Qbo, context.RealmId);
            System.Threading.Monitor.Enter(Gate);
            try
            {
                if (string.IsNullOrEmpty(context.RealmId) || !File.Exists(file))
                    throw new System.Exception("Unauthorized: company " + context.RealmId + " was not found (401)");
                var data = JsonConvert.DeserializeObject<Data>(File.ReadAllText(file), Json);
                data.Tables = new Dictionary<string, List<IEntity>>(data.Tables, StringComparer.OrdinalIgnoreCase);
                return new QboCompany(file, write, data);
            }
            catch
            {
                System.Threading.Monitor.Exit(Gate);
                throw;
            }
        }

        public void Dispose()
        {
            try
            {
                if (_write) File.WriteAllText(_file, JsonConvert.SerializeObject(_data, Json));
            }
            finally { System.Threading.Monitor.Exit(Gate); }
        }

        private List<IEntity> Table(string name)
        {
            if (!_data.Tables.TryGetValue(name, out var list))
            {
                list = new List<IEntity>();
                _data.Tables[name] = list;
            }
            return list;
        }

        private static T Copy<T>(T entity) =>
            (T)JsonConvert.DeserializeObject(JsonConvert.SerializeObject(entity, typeof(IEntity), Json), typeof(IEntity), Json);

        // ---- queries ----

        private static readonly Regex QueryPattern = new Regex(
            @"^\s*select\s+(?<what>\*|count\s*\(\s*\*\s*\))\s+from\s+(?<table>\w+)(?:\s+where\s+(?<where>.*?))?" +
            @"(?:\s+startposition\s+(?<start>\d+))?(?:\s+maxresults\s+(?<max>\d+))?\s*$",
            RegexOptions.IgnoreCase | RegexOptions.Singleline);

        private static readonly Regex CondPattern = new Regex(
            @"^\s*(?<field>\w+)\s*(?<op>>=|<=|=)\s*(?:'(?<text>(?:\\'|[^'])*)'|(?<word>\w+))\s*(?:and\b|$)",
            RegexOptions.IgnoreCase);

        public IList Query(string query)
        {
            var m = QueryPattern.Match(query ?? "");
            if (!m.Success) throw new System.Exception("QueryParserError: " + query);
            IEnumerable<IEntity> rows = Table(m.Groups["table"].Value);
            var where = m.Groups["where"].Value;
            while (where.Trim().Length > 0)
            {
                var c = CondPattern.Match(where);
                if (!c.Success) throw new System.Exception("QueryParserError: " + query);
                var field = c.Groups["field"].Value;
                var op = c.Groups["op"].Value;
                var literal = c.Groups["text"].Success ? c.Groups["text"].Value.Replace("\\'", "'") : c.Groups["word"].Value;
                rows = rows.Where(r => Matches(r, field, op, literal)).ToList();
                where = where.Substring(c.Length);
            }
            var found = rows.ToList();
            if (m.Groups["what"].Value != "*")
            {
                var type = Type.GetType("Intuit.Ipp.Data." + m.Groups["table"].Value, false, true) ?? typeof(IntuitEntity);
                return found.Select(_ => Activator.CreateInstance(type)).ToList();
            }
            var start = m.Groups["start"].Success ? int.Parse(m.Groups["start"].Value) : 1;
            var max = m.Groups["max"].Success ? int.Parse(m.Groups["max"].Value) : int.MaxValue;
            return found.Skip(Math.Max(start, 1) - 1).Take(max).Select(Copy).ToList();
        }

        private static bool Matches(IEntity row, string field, string op, string literal)
        {
            var prop = row.GetType().GetProperty(field, System.Reflection.BindingFlags.IgnoreCase |
                System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance);
            if (prop == null) throw new System.Exception("QueryValidationError: property " + field + " is not queryable");
            var value = prop.GetValue(row);
            int cmp;
            switch (value)
            {
                case DateTime d:
                    cmp = d.Date.CompareTo(DateTime.ParseExact(literal, "yyyy-MM-dd", CultureInfo.InvariantCulture));
                    break;
                case bool b:
                    return op == "=" && b == bool.Parse(literal);
                case Enum e:
                    return op == "=" && string.Equals(e.ToString(), literal.Replace(" ", ""), StringComparison.OrdinalIgnoreCase);
                case ReferenceType r:
                    cmp = string.Compare(r.Value, literal, StringComparison.OrdinalIgnoreCase);
                    break;
                default:
                    cmp = string.Compare(value?.ToString(), literal, StringComparison.OrdinalIgnoreCase);
                    break;
            }
            return op == "=" ? cmp == 0 : op == ">=" ? cmp >= 0 : cmp <= 0;
        }

        // ---- writes ----

        private List<IEntity> TableOf(IEntity entity) => Table(entity.GetType().Name);

        private IntuitEntity Stored(IEntity entity)
        {
            var id = (entity as IntuitEntity)?.Id;
            var row = TableOf(entity).Cast<IntuitEntity>().FirstOrDefault(e => e.Id == id);
            if (row == null) throw new System.Exception("Object Not Found: " + entity.GetType().Name + " " + id);
            return row;
        }

        public IEntity Add(IEntity entity)
        {
            var row = Copy((IntuitEntity)entity);
            row.Id = (_data.NextId++).ToString(CultureInfo.InvariantCulture);
            row.SyncToken = "0";
            if (row is Transaction txn)
            {
                txn.Line = txn.Line ?? new Line[0];
                if (string.IsNullOrEmpty(txn.DocNumber) && row is SalesTransaction)
                    txn.DocNumber = (1000 + TableOf(row).Count + 1).ToString(CultureInfo.InvariantCulture);
                if (!(row is Payment) && !(row is JournalEntry))
                {
                    txn.TotalAmt = txn.Line.Where(l => l.DetailType != LineDetailTypeEnum.DescriptionOnly).Sum(l => l.Amount);
                    txn.TotalAmtSpecified = true;
                }
                if (row is SalesTransaction sale) NameRef(sale.CustomerRef, "Customer");
                if (row is Payment pay) NameRef(pay.CustomerRef, "Customer");
                if (row is Bill bill) NameRef(bill.VendorRef, "Vendor");
            }
            TableOf(row).Add(row);
            return Copy(row);
        }

        private void NameRef(ReferenceType reference, string table)
        {
            if (reference == null || !string.IsNullOrEmpty(reference.name)) return;
            var row = Table(table).Cast<IntuitEntity>().FirstOrDefault(e => e.Id == reference.Value);
            if (row == null) throw new System.Exception("Invalid Reference Id: " + table + " " + reference.Value);
            reference.name = (row as Vendor)?.DisplayName ?? (row as Customer)?.FullyQualifiedName;
        }

        public IEntity Update(IEntity entity)
        {
            var old = Stored(entity);
            var row = Copy((IntuitEntity)entity);
            if (row.SyncToken != old.SyncToken) throw new System.Exception("Stale Object Error: SyncToken " + row.SyncToken);
            row.SyncToken = (int.Parse(old.SyncToken, CultureInfo.InvariantCulture) + 1).ToString(CultureInfo.InvariantCulture);
            var table = TableOf(entity);
            table[table.IndexOf(old)] = row;
            return Copy(row);
        }

        public IEntity Delete(IEntity entity)
        {
            var old = Stored(entity);
            TableOf(entity).Remove(old);
            return old;
        }

        public IEntity Find(IEntity entity) => Copy(Stored(entity));

        /// <summary>A plain one-page PDF that lists the entity's fields.</summary>
        public static byte[] Pdf(IEntity entity)
        {
            var text = JsonConvert.SerializeObject(entity, Formatting.Indented).Split('\n').Take(60)
                .Select(l => "(" + l.TrimEnd().Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)") + ") Tj T*");
            var stream = "BT /F1 9 Tf 11 TL 36 806 Td " + string.Join(" ", text) + " ET";
            var objects = new[]
            {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Contents 4 0 R /Resources << /Font << /F1 5 0 R >> >> >>",
                "<< /Length " + Encoding.ASCII.GetByteCount(stream) + " >>\nstream\n" + stream + "\nendstream",
                "<< /Type /Font /Subtype /Type1 /BaseFont /Courier >>"
            };
            var pdf = new StringBuilder("%PDF-1.4\n");
            var offsets = new List<int>();
            for (var i = 0; i < objects.Length; i++)
            {
                offsets.Add(Encoding.ASCII.GetByteCount(pdf.ToString()));
                pdf.Append(i + 1).Append(" 0 obj\n").Append(objects[i]).Append("\nendobj\n");
            }
            var xref = Encoding.ASCII.GetByteCount(pdf.ToString());
            pdf.Append("xref\n0 ").Append(objects.Length + 1).Append("\n0000000000 65535 f \n");
            foreach (var o in offsets) pdf.Append(o.ToString("D10")).Append(" 00000 n \n");
            pdf.Append("trailer\n<< /Size ").Append(objects.Length + 1).Append(" /Root 1 0 R >>\nstartxref\n").Append(xref).Append("\n%%EOF\n");
            return Encoding.ASCII.GetBytes(pdf.ToString());
        }
    }
}
