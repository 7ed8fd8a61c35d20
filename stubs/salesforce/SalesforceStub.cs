// Stand-in for Salesforce's SOAP API (the partner calls that Salesforce.sforce.SforceService makes):
// login, logout, describeGlobal, describeSObjects, describeSObject, create and query, served over
// HTTP on this machine. Accounts and objects come from accounts.txt and objects.txt beside it;
// records are kept in memory. Run it with a URL prefix (mono SalesforceStub.exe http://localhost:8765/),
// or start it inside a test process with new SalesforceStub(dataDir).Start(prefix).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Xml.Linq;

namespace SalesforceStub
{
    public class SfField
    {
        public string Name, Label, Type, ReferenceTo;
        public int Length;
        public bool Createable, Required;
    }

    public class SfObject
    {
        public string Name, Label, IdPrefix;
        public List<SfField> Fields = new List<SfField>();
        public SfField Field(string name) { return Fields.FirstOrDefault(f => string.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase)); }
    }

    public class SfFault : Exception
    {
        public readonly string Code;
        public SfFault(string code, string message) : base(code + ": " + message) { Code = code; }
    }

    public class SalesforceStub
    {
        private const string SoapNs = "http://schemas.xmlsoap.org/soap/envelope/";
        private static readonly XNamespace Partner = "urn:partner.soap.sforce.com";
        private static readonly XNamespace SObjectNs = "urn:sobject.partner.soap.sforce.com";
        private static readonly XNamespace Xsi = "http://www.w3.org/2001/XMLSchema-instance";

        private readonly List<string[]> _accounts = new List<string[]>();
        private readonly List<SfObject> _objects = new List<SfObject>();
        private readonly HashSet<string> _sessions = new HashSet<string>();
        private int _lastId;
        private HttpListener _listener;
        private string _prefix;

        /// <summary>Stored records: object name, then the fields of each record, Id included.</summary>
        public readonly Dictionary<string, List<Dictionary<string, string>>> Records =
            new Dictionary<string, List<Dictionary<string, string>>>(StringComparer.OrdinalIgnoreCase);

        public SalesforceStub(string dataDir)
        {
            foreach (string line in DataLines(Path.Combine(dataDir, "accounts.txt")))
                _accounts.Add(line.Split('|'));
            foreach (string line in DataLines(Path.Combine(dataDir, "objects.txt")))
            {
                string[] p = line.Trim().Split('|');
                if (!char.IsWhiteSpace(line[0]))
                {
                    _objects.Add(new SfObject { Name = p[0], Label = p[1], IdPrefix = (_objects.Count + 1).ToString("x3") });
                    Records[p[0]] = new List<Dictionary<string, string>>();
                    continue;
                }
                _objects.Last().Fields.Add(new SfField
                {
                    Name = p[0], Label = p[1], Type = p[2], Length = int.Parse(p[3]),
                    Createable = p[4].Contains("c"), Required = p[4].Contains("r"),
                    ReferenceTo = p[5].Length > 0 ? p[5] : null
                });
            }
        }

        private static IEnumerable<string> DataLines(string path)
        {
            return File.ReadAllLines(path).Where(l => l.Trim().Length > 0 && !l.StartsWith("#"));
        }

        public void Start(string prefix)
        {
            _prefix = prefix;
            _listener = new HttpListener();
            _listener.Prefixes.Add(prefix);
            _listener.Start();
            new Thread(() =>
            {
                while (_listener.IsListening)
                {
                    HttpListenerContext context;
                    try { context = _listener.GetContext(); }
                    catch (HttpListenerException) { return; }
                    catch (ObjectDisposedException) { return; }
                    Serve(context);
                }
            }) { IsBackground = true }.Start();
        }

        public void Stop()
        {
            _listener.Stop();
            _listener.Close();
        }

        private void Serve(HttpListenerContext context)
        {
            string reply;
            int status = 200;
            try
            {
                XDocument request = XDocument.Load(context.Request.InputStream);
                XElement call = request.Root.Elements().First(e => e.Name.LocalName == "Body").Elements().First();
                string session = request.Descendants().Where(e => e.Name.LocalName == "sessionId").Select(e => e.Value).FirstOrDefault();
                IEnumerable<XElement> result;
                lock (this)
                    result = Handle(call, session);
                reply = Envelope(new XElement(Partner + (call.Name.LocalName + "Response"), result));
            }
            catch (SfFault fault)
            {
                status = 500;
                reply = Envelope(new XElement(XName.Get("Fault", SoapNs),
                    new XAttribute(XNamespace.Xmlns + "sf", "urn:fault.partner.soap.sforce.com"),
                    new XElement("faultcode", "sf:" + fault.Code),
                    new XElement("faultstring", fault.Message)));
            }
            byte[] bytes = Encoding.UTF8.GetBytes(reply);
            context.Response.StatusCode = status;
            context.Response.ContentType = "text/xml; charset=utf-8";
            context.Response.OutputStream.Write(bytes, 0, bytes.Length);
            context.Response.Close();
        }

        private static string Envelope(XElement body)
        {
            XElement envelope = new XElement(XName.Get("Envelope", SoapNs),
                new XAttribute(XNamespace.Xmlns + "soapenv", SoapNs),
                new XAttribute(XNamespace.Xmlns + "sf", SObjectNs.NamespaceName),
                new XAttribute(XNamespace.Xmlns + "xsi", Xsi.NamespaceName),
                new XElement(XName.Get("Body", SoapNs), body));
            return "<?xml version=\"1.0\" encoding=\"UTF-8\"?>" + envelope.ToString(SaveOptions.DisableFormatting);
        }

        private static string Arg(XElement call, string name)
        {
            return call.Elements().Where(e => e.Name.LocalName == name).Select(e => e.Value).FirstOrDefault();
        }

        private IEnumerable<XElement> Handle(XElement call, string session)
        {
            string operation = call.Name.LocalName;
            if (operation == "login")
                return new[] { Login(Arg(call, "username"), Arg(call, "password")) };
            if (session == null || !_sessions.Contains(session))
                throw new SfFault("INVALID_SESSION_ID", "Invalid Session ID found in SessionHeader: Illegal Session");
            switch (operation)
            {
                case "logout":
                    _sessions.Remove(session);
                    return new XElement[0];
                case "describeGlobal":
                    // Every object is reported as createable, and only its label and name are
                    // given, unlike Salesforce, whose describeGlobal takes createable from each
                    // object's permissions and lists many more properties per object.
                    return new[] { R("result", R("encoding", "UTF-8"), R("maxBatchSize", 200),
                        _objects.Select(o => R("sobjects", R("createable", true), R("label", o.Label), R("name", o.Name)))) };
                case "describeSObject":
                    return new[] { Describe(Arg(call, "sObjectType")) };
                case "describeSObjects":
                    return call.Elements().Where(e => e.Name.LocalName == "sObjectType" && e.Value.Length > 0).Select(e => Describe(e.Value)).ToArray();
                case "create":
                    return call.Elements().Where(e => e.Name.LocalName == "sObjects").Select(Create).ToArray();
                case "query":
                    return new[] { Query(Arg(call, "queryString")) };
            }
            throw new SfFault("UNKNOWN_EXCEPTION", "Unsupported call " + operation);
        }

        private static XElement R(string name, params object[] content)
        {
            return new XElement(Partner + name, content.Select(c => c is bool ? ((bool)c ? "true" : "false") : c));
        }

        private XElement Login(string username, string passwordAndToken)
        {
            string[] account = _accounts.FirstOrDefault(a => a[0] == username && a[1] + a[2] == passwordAndToken);
            if (account == null)
                throw new SfFault("INVALID_LOGIN", "Invalid username, password, security token; or user locked out.");
            if (account[3].Contains("apidisabled"))
                throw new SfFault("API_DISABLED_FOR_ORG", "API is not enabled for this Organization or Partner");
            string session = Guid.NewGuid().ToString("N");
            _sessions.Add(session);
            return R("result",
                R("metadataServerUrl", _prefix + "services/Soap/m/39.0"),
                R("passwordExpired", account[3].Contains("expired")),
                R("sandbox", false),
                R("serverUrl", _prefix + "services/Soap/u/39.0"),
                R("sessionId", session),
                R("userId", "005" + account[0].GetHashCode().ToString("x8").PadLeft(12, '0')));
        }

        private SfObject Object(string name)
        {
            SfObject o = _objects.FirstOrDefault(x => string.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase));
            if (o == null)
                throw new SfFault("INVALID_TYPE", "sObject type '" + name + "' is not supported.");
            return o;
        }

        private XElement Describe(string name)
        {
            SfObject o = Object(name);
            // Fields carry only createable, label, length, name, nillable, referenceTo and type,
            // and the object is always createable; Salesforce's describe result also includes
            // properties such as updateable, picklist values and the object's key prefix, which a
            // client reading them gets here as absent.
            return R("result", R("createable", true),
                o.Fields.Select(f => R("fields", R("createable", f.Createable), R("label", f.Label), R("length", f.Length),
                    R("name", f.Name), R("nillable", !f.Required),
                    (f.ReferenceTo ?? "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries).Select(r => R("referenceTo", r)),
                    R("type", f.Type))),
                R("label", o.Label), R("name", o.Name));
        }

        private XElement Create(XElement sObject)
        {
            SfObject o = Object(Arg(sObject, "type"));
            Dictionary<string, string> record = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            foreach (XElement e in sObject.Elements().Where(e => e.Name.LocalName != "type" && e.Name.LocalName != "fieldsToNull"))
            {
                SfField f = o.Field(e.Name.LocalName);
                if (f == null)
                    throw new SfFault("INVALID_FIELD", "No such column '" + e.Name.LocalName + "' on entity '" + o.Name + "'.");
                if (e.Value.Length > 0)
                    record[f.Name] = e.Value;
            }

            foreach (SfField f in o.Fields)
            {
                string value;
                record.TryGetValue(f.Name, out value);
                if (f.Required && value == null)
                    return Failed("REQUIRED_FIELD_MISSING", "Required fields are missing: [" + f.Name + "]", f.Name);
                if (value == null)
                    continue;
                if (f.Type == "email" && !Regex.IsMatch(value, @"^[^@\s]+@[^@\s]+\.[^@\s]+$"))
                    return Failed("INVALID_EMAIL_ADDRESS", f.Label + ": invalid email address: " + value, f.Name);
                if (f.Length > 0 && f.Type != "reference" && value.Length > f.Length)
                    return Failed("STRING_TOO_LONG", f.Label + ": data value too large: " + value + " (max length=" + f.Length + ")", f.Name);
                // The e-mail duplicate check is fixed to Contact and Lead and always applies. In
                // Salesforce, duplicate detection depends on the duplicate and matching rules set
                // up in the org, so the same create may succeed there.
                if (f.Name == "Email" && (o.Name == "Contact" || o.Name == "Lead")
                    && Records[o.Name].Any(r => r.ContainsKey("Email") && string.Equals(r["Email"], value, StringComparison.OrdinalIgnoreCase)))
                    return Failed("DUPLICATES_DETECTED", "Use one of these records? A " + o.Name + " with this e-mail exists already.", f.Name);
            }

            // Ids are 15 characters: the hexadecimal counter prefix (for example, the third object
            // in objects.txt gives 003) plus 12 digits. Salesforce's SOAP API returns 18-character
            // ids, and its key prefixes are fixed per object type, not set by file order.
            string id = o.IdPrefix + (++_lastId).ToString("D12");
            record["Id"] = id;
            Records[o.Name].Add(record);
            Console.WriteLine("Stored " + o.Name + " " + id + ": " + string.Join(", ", record.Where(kv => kv.Key != "Id")
                .Select(kv => kv.Key + "=" + (o.Field(kv.Key).Type == "base64" ? "<" + Convert.FromBase64String(kv.Value).Length + " bytes>" : kv.Value.Replace("\n", "\\n")))));
            return R("result", R("id", id), R("success", true));
        }

        private static XElement Failed(string statusCode, string message, string field)
        {
            return R("result", R("errors", R("fields", field), R("message", message), R("statusCode", statusCode)),
                R("id", new XAttribute(Xsi + "nil", true)), R("success", false));
        }

        private XElement Query(string soql)
        {
            // Only "select Id from X where field = 'value'" is accepted, and any other SOQL faults
            // with MALFORMED_QUERY, whereas Salesforce accepts field lists, AND/OR, LIKE, ORDER
            // BY, LIMIT and so on.
            Match m = Regex.Match(soql ?? "", @"^\s*select\s+Id\s+from\s+(\w+)\s+where\s+(?:\w+\.)?(\w+)\s*=\s*'((?:[^'\\]|\\.)*)'\s*$", RegexOptions.IgnoreCase);
            if (!m.Success)
                throw new SfFault("MALFORMED_QUERY", "unexpected token in: " + soql);
            SfObject o = Object(m.Groups[1].Value);
            SfField f = o.Field(m.Groups[2].Value);
            if (f == null)
                throw new SfFault("INVALID_FIELD", "No such column '" + m.Groups[2].Value + "' on entity '" + o.Name + "'.");
            string value = Regex.Replace(m.Groups[3].Value, @"\\(.)", "$1");
            List<XElement> found = Records[o.Name]
                .Where(r => r.ContainsKey(f.Name) && string.Equals(r[f.Name], value, StringComparison.OrdinalIgnoreCase))
                .Select(r => R("records", new XAttribute(Xsi + "type", "sf:sObject"),
                    new XElement(SObjectNs + "type", o.Name), new XElement(SObjectNs + "Id", r["Id"])))
                .ToList();
            // All matches come back in one batch with done true and no query locator; Salesforce
            // may split large results and return a locator for queryMore, which this stub does not
            // serve.
            return R("result", R("done", true), R("queryLocator", new XAttribute(Xsi + "nil", true)), found, R("size", found.Count));
        }

        public static void Main(string[] args)
        {
            if (args.Length < 1)
            {
                Console.Error.WriteLine("usage: SalesforceStub.exe URL-prefix [data folder]");
                Environment.Exit(2);
            }
            string dataDir = args.Length > 1 ? args[1] : AppDomain.CurrentDomain.BaseDirectory;
            new SalesforceStub(dataDir).Start(args[0]);
            Console.WriteLine("Salesforce stand-in listening on " + args[0]);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
