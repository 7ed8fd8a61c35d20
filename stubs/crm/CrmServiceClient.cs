// Stand-in for Microsoft.Xrm.Tooling.Connector.CrmServiceClient, the client of a Microsoft Dynamics
// CRM server, with the members CRM2011 calls. It holds one organisation in memory for the process
// (entities and attributes from schema.txt beside it) and does the server's work itself: Create,
// Retrieve, RetrieveMultiple of a QueryExpression, Update, Delete and Execute of a
// RetrieveEntityRequest. Refusals are FaultExceptions whose OrganizationServiceFault holds the
// server's error code, as the real service throws them.
// The sign-in is not rebuilt: a well-formed connection string connects.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.ServiceModel;
using Microsoft.Xrm.Sdk;
using Microsoft.Xrm.Sdk.Messages;
using Microsoft.Xrm.Sdk.Metadata;
using Microsoft.Xrm.Sdk.Query;

namespace Microsoft.Xrm.Tooling.Connector
{
    public class CrmServiceClient
    {
        private const string DoesNotExist = "0x80040217";
        private const string NoSuchAttribute = "0x80041103";
        private const string TooLong = "0x80044331";

        private class Attr
        {
            public string Name, Label, Target;
            public AttributeTypeCode Type;
            public int MaxLength;
            public Dictionary<int, string> Options = new Dictionary<int, string>();
        }

        private class EntityDef
        {
            public string Name, Label, PrimaryName;
            public List<Attr> Attributes = new List<Attr>();
        }

        private static readonly List<EntityDef> Schema = LoadSchema();

        /// <summary>The organisation's records: entity logical name, then id, then attributes.</summary>
        private static readonly Dictionary<string, Dictionary<Guid, Dictionary<string, object>>> Records =
            Schema.ToDictionary(e => e.Name, e => new Dictionary<Guid, Dictionary<string, object>>());

        public bool IsReady { get; private set; }
        public string LastCrmError { get; private set; }

        public CrmServiceClient(string connectionString)
        {
            Dictionary<string, string> parts = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            foreach (string part in connectionString.Split(';'))
            {
                int eq = part.IndexOf('=');
                if (eq > 0)
                    parts[part.Substring(0, eq).Trim()] = part.Substring(eq + 1).Trim();
            }
            Func<string, string> get = key => parts.ContainsKey(key) ? parts[key] : "";
            string authType = get("AuthType");
            Uri url;
            if (!Uri.TryCreate(get("Url"), UriKind.Absolute, out url) || (url.Scheme != "http" && url.Scheme != "https"))
                LastCrmError = "Url must be an absolute http or https URL: '" + get("Url") + "'";
            else if (authType.Equals("Office365", StringComparison.OrdinalIgnoreCase) || authType.Equals("IFD", StringComparison.OrdinalIgnoreCase))
                LastCrmError = get("Username") == "" || get("Password") == "" ? "AuthType " + authType + " needs Username and Password" : "";
            else if (authType.Equals("AD", StringComparison.OrdinalIgnoreCase))
                LastCrmError = get("Username") != "" && (get("Domain") == "" || get("Password") == "") ? "AuthType AD with a Username needs Domain and Password" : "";
            else
                LastCrmError = "Unknown AuthType '" + authType + "'";
            IsReady = LastCrmError == "";
        }

        private static List<EntityDef> LoadSchema()
        {
            List<EntityDef> schema = new List<EntityDef>();
            string path = Path.Combine(Path.GetDirectoryName(typeof(CrmServiceClient).Assembly.Location), "schema.txt");
            foreach (string line in File.ReadAllLines(path).Where(l => l.Trim().Length > 0 && !l.StartsWith("#")))
            {
                string[] p = line.Trim().Split('|');
                if (!char.IsWhiteSpace(line[0]))
                {
                    schema.Add(new EntityDef { Name = p[0], Label = p[1], PrimaryName = p[2] });
                    continue;
                }
                Attr attr = new Attr { Name = p[0], Label = p[1], Type = (AttributeTypeCode)Enum.Parse(typeof(AttributeTypeCode), p[2]) };
                if (attr.Type == AttributeTypeCode.String || attr.Type == AttributeTypeCode.Memo)
                    attr.MaxLength = int.Parse(p[3]);
                else if (attr.Type == AttributeTypeCode.Lookup)
                    attr.Target = p[3];
                else if (attr.Type == AttributeTypeCode.Picklist)
                    foreach (string option in p[3].Split(','))
                        attr.Options[int.Parse(option.Split('=')[0])] = option.Split('=')[1];
                schema.Last().Attributes.Add(attr);
            }
            return schema;
        }

        private static FaultException<OrganizationServiceFault> Fault(string code, string message)
        {
            OrganizationServiceFault fault = new OrganizationServiceFault { ErrorCode = unchecked((int)Convert.ToUInt32(code, 16)), Message = message };
            return new FaultException<OrganizationServiceFault>(fault, new FaultReason(message));
        }

        private static EntityDef Def(string entityName)
        {
            EntityDef def = Schema.FirstOrDefault(e => e.Name == entityName);
            if (def == null)
                throw Fault(DoesNotExist, "Could not find an entity with name " + entityName);
            return def;
        }

        private static Dictionary<string, object> Record(string entityName, Guid id)
        {
            Def(entityName);
            Dictionary<string, object> record;
            if (!Records[entityName].TryGetValue(id, out record))
                throw Fault(DoesNotExist, entityName + " With Id = " + id + " Does Not Exist");
            return record;
        }

        private static void Check(EntityDef def, Entity entity)
        {
            // Only the attribute's name and the length of string values are checked. A value of
            // the wrong type, such as text for a lookup, is stored as given, whereas the CRM
            // service refuses it.
            foreach (KeyValuePair<string, object> kv in entity.Attributes)
            {
                Attr attr = def.Attributes.FirstOrDefault(a => a.Name == kv.Key);
                if (attr == null)
                    throw Fault(NoSuchAttribute, "'" + def.Name + "' entity doesn't contain attribute with Name = '" + kv.Key + "'.");
                string text = kv.Value as string;
                if (text != null && attr.MaxLength > 0 && text.Length > attr.MaxLength)
                    throw Fault(TooLong, "A validation error occurred. The length of the '" + kv.Key + "' attribute of the '" + def.Name
                        + "' entity exceeded the maximum allowed length of '" + attr.MaxLength + "'.");
            }
        }

        private static void SetFullName(string entityName, Dictionary<string, object> record)
        {
            if (entityName == "contact" || entityName == "lead")
                record["fullname"] = ((record.ContainsKey("firstname") ? record["firstname"] : "") + " "
                    + (record.ContainsKey("lastname") ? record["lastname"] : "")).Trim();
        }

        private static DateTime Now()
        {
            DateTime now = DateTime.UtcNow;
            return new DateTime(now.Ticks - now.Ticks % TimeSpan.TicksPerSecond, DateTimeKind.Utc);
        }

        public Guid Create(Entity entity)
        {
            lock (Records)
            {
                EntityDef def = Def(entity.LogicalName);
                Check(def, entity);
                Guid id = entity.Id != Guid.Empty ? entity.Id : Guid.NewGuid();
                Dictionary<string, object> record = entity.Attributes.ToDictionary(kv => kv.Key, kv => kv.Value);
                record[def.Name + "id"] = id;
                record["createdon"] = record["modifiedon"] = Now();
                // Only statuscode is filled in for contacts and leads. The CRM service also sets
                // statecode and system fields such as ownerid and createdby, which records here
                // never get.
                if (def.Name == "contact" || def.Name == "lead")
                    record["statuscode"] = new OptionSetValue(1);
                if (def.Name == "annotation")
                    record["isdocument"] = record.ContainsKey("documentbody") && record["documentbody"] != null;
                SetFullName(def.Name, record);
                Records[def.Name][id] = record;
                return id;
            }
        }

        private static Entity ToEntity(string entityName, Guid id, Dictionary<string, object> record, ColumnSet columns)
        {
            Entity entity = new Entity(entityName, id);
            foreach (KeyValuePair<string, object> kv in record)
            {
                if (!columns.AllColumns && !columns.Columns.Contains(kv.Key))
                    continue;
                EntityReference reference = kv.Value as EntityReference;
                if (reference != null)
                {
                    Dictionary<string, object> target;
                    EntityDef targetDef = Schema.FirstOrDefault(e => e.Name == reference.LogicalName);
                    reference = new EntityReference(reference.LogicalName, reference.Id);
                    if (targetDef != null && Records[targetDef.Name].TryGetValue(reference.Id, out target) && target.ContainsKey(targetDef.PrimaryName))
                        reference.Name = target[targetDef.PrimaryName] as string;
                    entity[kv.Key] = reference;
                }
                else
                    entity[kv.Key] = kv.Value;
            }
            return entity;
        }

        public Entity Retrieve(string entityName, Guid id, ColumnSet columnSet)
        {
            lock (Records)
                return ToEntity(entityName, id, Record(entityName, id), columnSet);
        }

        /// <summary>The value as the text a condition compares.</summary>
        private static string Text(object value)
        {
            if (value is EntityReference) return ((EntityReference)value).Id.ToString();
            if (value is OptionSetValue) return ((OptionSetValue)value).Value.ToString();
            return Convert.ToString(value);
        }

        private static bool Holds(ConditionExpression condition, Dictionary<string, object> record)
        {
            object value;
            record.TryGetValue(condition.AttributeName, out value);
            switch (condition.Operator)
            {
                case ConditionOperator.NotNull:
                    return value != null;
                case ConditionOperator.Like:
                    string pattern = "^" + Regex.Escape(Text(condition.Values[0])).Replace("%", ".*").Replace("_", ".") + "$";
                    return value != null && Regex.IsMatch(Text(value), pattern, RegexOptions.IgnoreCase | RegexOptions.Singleline);
            }
            // Only NotNull and Like are evaluated; Equal and every other operator end in this
            // fault, though the CRM service supports them.
            throw Fault("0x80040203", "The condition operator " + condition.Operator + " is not supported");
        }

        public EntityCollection RetrieveMultiple(QueryBase query)
        {
            QueryExpression expression = query as QueryExpression;
            // FetchExpression and QueryByAttribute queries are refused here; the real
            // RetrieveMultiple accepts both.
            if (expression == null)
                throw Fault("0x80040203", "Only a QueryExpression is supported");
            lock (Records)
            {
                EntityDef def = Def(expression.EntityName);
                EntityCollection result = new EntityCollection { EntityName = def.Name };
                // Only the top-level conditions are tested, all joined by AND. An Or filter
                // operator, nested filters, link entities, ordering, TopCount and paging are
                // ignored, while the service applies them.
                foreach (KeyValuePair<Guid, Dictionary<string, object>> record in Records[def.Name])
                    if (expression.Criteria.Conditions.All(c => Holds(c, record.Value)))
                        result.Entities.Add(ToEntity(def.Name, record.Key, record.Value, expression.ColumnSet));
                return result;
            }
        }

        public void Update(Entity entity)
        {
            lock (Records)
            {
                EntityDef def = Def(entity.LogicalName);
                Dictionary<string, object> record = Record(def.Name, entity.Id);
                Check(def, entity);
                foreach (KeyValuePair<string, object> kv in entity.Attributes)
                    record[kv.Key] = kv.Value;
                record["modifiedon"] = Now();
                SetFullName(def.Name, record);
            }
        }

        public void Delete(string entityName, Guid id)
        {
            lock (Records)
            {
                Record(entityName, id);
                Records[entityName].Remove(id);
            }
        }

        public OrganizationResponse Execute(OrganizationRequest request)
        {
            RetrieveEntityRequest retrieveEntity = request as RetrieveEntityRequest;
            // Any request other than RetrieveEntityRequest faults here, while the service executes
            // many message types. Of this request, only LogicalName and the Attributes flag are
            // read.
            if (retrieveEntity == null)
                throw Fault("0x80040203", "The request " + request.RequestName + " is not supported");
            EntityDef def = Def(retrieveEntity.LogicalName);
            EntityMetadata metadata = new EntityMetadata { LogicalName = def.Name, DisplayName = LabelOf(def.Label) };
            if ((retrieveEntity.EntityFilters & EntityFilters.Attributes) != 0)
                typeof(EntityMetadata).GetProperty("Attributes").SetValue(metadata, def.Attributes.Select(Metadata).ToArray());
            RetrieveEntityResponse response = new RetrieveEntityResponse();
            response.Results["EntityMetadata"] = metadata;
            return response;
        }

        private static Label LabelOf(string text)
        {
            LocalizedLabel label = new LocalizedLabel(text, 1033);
            return new Label(label, new[] { label });
        }

        private static AttributeMetadata Metadata(Attr attr)
        {
            AttributeMetadata metadata;
            switch (attr.Type)
            {
                case AttributeTypeCode.String: metadata = new StringAttributeMetadata { MaxLength = attr.MaxLength }; break;
                case AttributeTypeCode.Memo: metadata = new MemoAttributeMetadata { MaxLength = attr.MaxLength }; break;
                case AttributeTypeCode.Lookup: metadata = new LookupAttributeMetadata { Targets = attr.Target.Split(',') }; break;
                case AttributeTypeCode.DateTime: metadata = new DateTimeAttributeMetadata(); break;
                case AttributeTypeCode.Boolean: metadata = new BooleanAttributeMetadata(); break;
                case AttributeTypeCode.Picklist:
                    OptionSetMetadata options = new OptionSetMetadata();
                    foreach (KeyValuePair<int, string> option in attr.Options)
                        options.Options.Add(new OptionMetadata(LabelOf(option.Value), option.Key));
                    metadata = new PicklistAttributeMetadata { OptionSet = options };
                    break;
                default: metadata = new UniqueIdentifierAttributeMetadata(); break;
            }
            metadata.LogicalName = attr.Name;
            metadata.DisplayName = LabelOf(attr.Label);
            return metadata;
        }
    }
}
