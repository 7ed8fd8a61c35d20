/*
 * Talks to Salesforce through its SOAP partner and metadata services to describe objects and to
 * create records from a contact. Connect must run first: it logs in and then points both service
 * proxies at the returned server URLs and session id, which every later call relies on. Field
 * metadata is fetched per object with describeSObject and kept in a cache keyed by the lower-cased
 * object name, so repeated field lookups cost one remote call per object. SendContact finds or
 * creates parent records through a field mapping, creates the main record linked to them, and
 * attaches a picture when the main object is Contact.
 */
using System;
using System.IO;
using System.Net;
using System.Web.Services.Protocols;
using System.Xml;
using System.Collections.Generic;
using System.Diagnostics;

using BRAROZO.Common;
using BRAROZO.Common.Export;

using BRAROZO.Solnevio.Data;
using BRAROZO.Solnevio.Export.Salesforce.Data;

namespace BRAROZO.Solnevio.Export.Salesforce
{
    public class Export
    {
        #region Init 

        public Export()
        {
            _isConnected = false;
        }

        /// <summary>
        /// Leaves proxy untouched when ProxyServer.Get reports failure, so the caller's null means
        /// a direct connection, and the failure text is only traced. The (int) cast unboxes
        /// proxy_port, which works only if Get leaves a boxed int in it.
        /// </summary>
        private void _getProxy(ref WebProxy proxy)
        {
            string          proxy_address = "";
            ValueType       proxy_port = 0;
            string          log = "";

            if (ProxyServer.Get(ref proxy_address, ref proxy_port, ref log)) {
                proxy = new WebProxy(proxy_address, (int)proxy_port);
            } else {
                Trace.WriteLine(log);
            }
         
        }

        #endregion

        #region Connection

        protected bool       _isConnected;

        public bool IsConnected
        {
            get { return _isConnected; }
        }

        public void Connect(string username, string password, string securitytoken)
        {
            // Avoids "The request was aborted: Could not create SSL/TLS secure channel" on .NET Framework 4.5
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls | System.Net.SecurityProtocolType.Tls11 | System.Net.SecurityProtocolType.Tls12;

            WebProxy webProx = null;
            _getProxy(ref webProx);

            Trace.WriteLine("In Login with username = " + username);
            // A second Connect logs the old session out and reuses the same service objects. The
            // proxy is applied only when those objects are first created, so a reconnect keeps the
            // proxy they were built with.
            if (_sforceService != null) {
                _sforceService.logout();
            } else {
                _sforceService = new global::Salesforce.sforce.SforceService();
                if (webProx != null) {
                    _sforceService.Proxy = webProx;
                }
            }

            if (_metadataService == null) {
                _metadataService = new global::Salesforce.sforceMetadata.MetadataService();
                if (webProx != null) {
                    _metadataService.Proxy = webProx;
                }
            }

            // Timeout is in milliseconds, so each call on this service may wait up to 60 seconds.
            _sforceService.Timeout = 60000;

            global::Salesforce.sforce.LoginResult loginResult = null;
            try
            {
                Trace.WriteLine("Loggin in (call to SforceService.login) ...");
                // The security token is appended directly to the password: password "pw" with
                // token "T0K" is sent as "pwT0K".
                loginResult = _sforceService.login(username, (password + securitytoken));
            }
            catch (SoapException soap_e)
            {
                // Dropping the service on any login failure makes the next Connect build a fresh
                // one instead of calling logout on a session that never existed; _metadataService
                // is kept either way.
                _sforceService = null;
                // Only the fault code API_DISABLED_FOR_ORG gets its own error code. Every other
                // SOAP fault, and any other exception, maps to ErrorCode.login and keeps its
                // message.
                if ("API_DISABLED_FOR_ORG" == soap_e.Code.Name)
                    throw new BRAROZO.Common.Export.Exception(soap_e.Message, ErrorCode.loginAPIDisabled);
                else
                    throw new BRAROZO.Common.Export.Exception(soap_e.Message, ErrorCode.login);
            }
            catch (System.Exception e)
            {
                _sforceService = null;
                throw new BRAROZO.Common.Export.Exception(e.Message, ErrorCode.login);
            }

            if (loginResult.passwordExpired)
            {
                _sforceService = null;
                Trace.WriteLine("Password has expired");
                throw new BRAROZO.Common.Export.Exception(ErrorCode.loginPasswordExpired);
            }
                        
            // Login happens against the default endpoint, and later calls must go to the instance
            // URLs that login returns, which is why both services are repointed here.
            _sforceService.Url = loginResult.serverUrl;
            _metadataService.Url = loginResult.metadataServerUrl;
            // Both services carry the session id in their SOAP header; without these headers,
            // later calls would be sent with no session.
            _sforceService.SessionHeaderValue = new global::Salesforce.sforce.SessionHeader();
            _metadataService.SessionHeaderValue = new global::Salesforce.sforceMetadata.SessionHeader();
            _sforceService.SessionHeaderValue.sessionId = loginResult.sessionId;
            _metadataService.SessionHeaderValue.sessionId = loginResult.sessionId;

            // Set only once login and session setup have all succeeded.
            _isConnected = true;
        }

        #endregion

        #region Soap

        private global::Salesforce.sforce.SforceService         _sforceService;
        private global::Salesforce.sforceMetadata.MetadataService         _metadataService;

        #endregion
        
        #region Export
        #region Public Export
        /// <summary>
        /// Reference fields are left out. Each call builds a fresh list from the cached entity, so
        /// only the first call for an object triggers a describe.
        /// </summary>
        public IList<string> GetFieldsName(string EntityName)
        {
            List<string> l = new List<string>();
            
            foreach (Field field in _entity(new NameAndLabel(EntityName)).Fields)
            {
                // Ignore IDs
                if (!field.IsForeignKey)
                    l.Add(field.Name.Name);
            }

            // We cannot return l.AsReadOnly() because update_queue modify the collection 
            return l;
        }

        public int GetFieldLength(string EntityName, string FieldName)
        {
            return _getField(EntityName, FieldName).Length;
        }

        public void GetFieldDisplayName(string EntityName, string FieldName, out string displayName)
        {
            displayName = _getField(EntityName, FieldName).DisplayName;
        }

        public bool IsWritableField(string EntityName, string FieldName)
        {
            return _getField(EntityName, FieldName).IsWritable;
        }

        /// <summary>
        /// Linear search with both names lower-cased, so "lastname" finds "LastName"; no match
        /// throws invalidFieldName with both names in the message. GetFieldLength,
        /// GetFieldDisplayName and IsWritableField all go through here.
        /// </summary>
        private Field _getField(string EntityName, string FieldName)
        {
            foreach (Field field in _entity(new NameAndLabel(EntityName)).Fields)
            {
     
                if (field.Name.Name.ToLower() == FieldName.ToLower())
                {
                    return field;
                }
            }

            throw new BRAROZO.Common.Export.Exception("EntityName=" + EntityName + " ; FieldName=" + FieldName, ErrorCode.invalidFieldName);
        }

        #endregion

        #region EntitiesName
        /// <summary>
        /// Nothing is cached here: every call runs describeGlobal and then one describeSObjects
        /// call per chunk of names.
        /// </summary>
        private IList<NameAndLabel>     _entitiesName()
        {
            Trace.WriteLine("In EntitiesName");

            List<NameAndLabel> entitiesName = new List<NameAndLabel>();
            global::Salesforce.sforce.DescribeGlobalResult   dgr;
            try
            {
                Trace.WriteLine("In EntitiesName (call to sforce.describeGlobal) ...");
                dgr = _sforceService.describeGlobal();
            }
            catch (SoapException soap_e)
            {
                Trace.WriteLine("Catching SoapException");
                Trace.WriteLine("An unexpected error has occurred: ");
                Trace.Indent();
                Trace.WriteLine("Message: " + soap_e.Message);
                Trace.WriteLine("Error code: " + soap_e.Code);
                Trace.WriteLine("Stack: " + soap_e.StackTrace);
                Trace.Unindent();
                throw new BRAROZO.Common.Export.Exception(soap_e.Message, ErrorCode.queryMetadataEntities);
            }   

            // Names are sent to describeSObjects in chunks of 100. With 250 objects, indices 0–99
            // and 100–199 fill two chunks, and the last 50 go into a third whose remaining slots
            // stay null. With exactly 200, idx is back at 0 and no extra chunk is added.
            string[] tab = new string[100];
            List<string[]> entities_chunks = new List<string[]>();
            int idx = 0;
            for (int i = 0; i < dgr.sobjects.Length; ++i)
            { 
                tab[idx] = dgr.sobjects[i].name;
                if ((idx + 1) < 100)
                    ++idx;
                else
                {
                    idx = 0;
                    entities_chunks.Add(tab);
                    tab = new string[100];
                                            
                }
            }
            if (idx > 0)
                entities_chunks.Add(tab);

            foreach (string[] entities_chunk in entities_chunks)
            {
                global::Salesforce.sforce.DescribeSObjectResult[] dsor;
                try
                {
                    Trace.WriteLine("In EntitiesName (call to sforce.describeSObjects) ...");
                    dsor = _sforceService.describeSObjects(entities_chunk);
                }
                catch (SoapException soap_e)
                {
                    Trace.WriteLine("Catching SoapException");
                    Trace.WriteLine("An unexpected error has occurred: ");
                    Trace.Indent();
                    Trace.WriteLine("Message: " + soap_e.Message);
                    Trace.WriteLine("Error code: " + soap_e.Code);
                    Trace.WriteLine("Stack: " + soap_e.StackTrace);
                    Trace.Unindent();
                    throw new BRAROZO.Common.Export.Exception(soap_e.Message, ErrorCode.queryMetadataEntitiesDetails);
                }

                for (int i = 0; i < dsor.Length; ++i)
                {
                    entitiesName.Add(new NameAndLabel(dsor[i].name, dsor[i].label));
                }
            }
            // Entities come back chunk by chunk, in the order describeSObjects returns them.
            return entitiesName.AsReadOnly();
        }
        
        #endregion

        #region EntitiesCache 

        /// <summary>
        /// Keys are lower-cased on every access, so "Contact" and "contact" hit the same entry.
        /// GetEntityFromCache throws KeyNotFoundException unless ContainsEntity was checked first.
        /// </summary>
        private class EntitiesCache
        {
            public bool ContainsEntity(string entityName)
            {
                return _entitiesCache.ContainsKey(entityName.ToLower());
            }

            public Entity GetEntityFromCache(string entityName)
            {
                return _entitiesCache[entityName.ToLower()];
            }

            public void SetEntityToCache(string entityName, Entity e)
            {
                _entitiesCache[entityName.ToLower()] = e;
            }

            private Dictionary<string /* entityName.ToLower */, Entity>  _entitiesCache = new Dictionary<string, Entity>();
        }
        private EntitiesCache _entitiesCache = new EntitiesCache();

        #endregion 

        #region Entity
        /// <summary>
        /// On a miss, describes the object once and stores the result. The cached Entity keeps
        /// whichever NameAndLabel the first caller passed, and entries never expire, so schema
        /// changes made after the first describe are not seen by this instance.
        /// </summary>
        private Entity _entity(NameAndLabel entityName)
        {
            if (_entitiesCache.ContainsEntity(entityName.Name))
            {
                return _entitiesCache.GetEntityFromCache(entityName.Name);
            }            

            Trace.WriteLine("In Entity with entityName.Name = " + entityName.Name);

            Entity entity = new Entity(entityName);

            foreach (Field field in _fields(entityName))
            {
                entity.AddField(field);
            }

            _entitiesCache.SetEntityToCache(entityName.Name, entity);

            return entity;
        }
        #endregion

        #region Fields
        /// <summary>
        /// Keeps only reference fields and text-like fields (string, email, phone, url, textarea)
        /// and drops every other type. Writability comes from createable, that is, whether the
        /// field can be set when a record is created.
        /// </summary>
        private IList<Field>            _fields(NameAndLabel entityName)
        {
            Trace.WriteLine("In Fields with entityName.Name = " + entityName.Name);

            List<Field> fields = new List<Field>();
            global::Salesforce.sforce.DescribeSObjectResult        dsor;
            try
            {
                Trace.WriteLine("In Fields (call to sforce.describeSObjects) ...");
                dsor = _sforceService.describeSObject(entityName.Name);
            }
            catch (SoapException soap_e)
            {
                Trace.WriteLine("Catching SoapException");
                Trace.WriteLine("An unexpected error has occurred: ");
                Trace.Indent();
                Trace.WriteLine("Message: " + soap_e.Message);
                Trace.WriteLine("Error code: " + soap_e.Code);
                Trace.WriteLine("Stack: " + soap_e.StackTrace);
                Trace.Unindent();
                throw new BRAROZO.Common.Export.Exception(soap_e.Message, ErrorCode.queryMetadataFields);
            }

            for (int i = 0; i < dsor.fields.Length; i++)
            {
                global::Salesforce.sforce.Field field = dsor.fields[i];

                // For reference fields, referenceTo lists the target objects; a non-null list
                // makes Field.IsForeignKey true and keeps the field out of GetFieldsName.
                if (field.type.Equals(global::Salesforce.sforce.fieldType.reference))
                {
                    // reference : ID      
                    Field f = new Field(new NameAndLabel(field.name, field.label), field.length, field.referenceTo, field.createable);
                    fields.Add(f);
                } 
                else if (field.type == global::Salesforce.sforce.fieldType.@string 
                      || field.type == global::Salesforce.sforce.fieldType.email
                      || field.type == global::Salesforce.sforce.fieldType.phone
                      || field.type == global::Salesforce.sforce.fieldType.url
                      || field.type == global::Salesforce.sforce.fieldType.textarea) {
                    // string or email or phone or url or textarea  : Text fields such as Text and EncryptedString, Text Area, Email and Phone that are not formulas
                    Field f = new Field(new NameAndLabel(field.name, field.label), field.length, field.referenceTo, field.createable);
                    fields.Add(f);
                }
            }

            return fields.AsReadOnly();
        }
        #endregion

        public void SendContact(Contact contact, FieldMapping fieldMapping)
        {
            // The main record's field/value pairs come from the mapping for MainEntityName, and
            // parent links are added to this same dictionary before it is sent.
            Dictionary<string, string> fields  = fieldMapping.FieldNameFielValue_By_Entity_Name(contact, fieldMapping, fieldMapping.MainEntityName);

            // --------------------------------------
            //  parents
            // 

            foreach (string parent in fieldMapping.GetParents())
            {
                string                      parent_entity_id = null;
                // A parent is matched by its mapped Name value, and when several records share
                // that name the first id returned is used. The mapping must yield a "Name" entry
                // for each parent, or the indexer throws KeyNotFoundException.
                IList<string>               parents_ids = GetEntitiesId(parent, fieldMapping.FieldNameFielValue_By_Entity_Name(contact, fieldMapping, parent)["Name"]);

                if (0 < parents_ids.Count)
                    parent_entity_id = parents_ids[0];

                // With no match, the parent is created from all its mapped fields, and
                // parent_entity_id receives the new record's id.
                if (null == parent_entity_id)
                    CreateEntity(parent, fieldMapping.FieldNameFielValue_By_Entity_Name(contact, fieldMapping, parent), out parent_entity_id);

                Link link = null;
                // Dictionary.Add throws ArgumentException if the mapping already put a value under
                // the link's child field name.
                if (fieldMapping.GetLinkToAParent(parent, out link))
                    fields.Add(link.Child.FieldName, parent_entity_id);
 
 
            }

            string contactId = "";
            // Runs only after every parent is resolved, because the link fields must already be in
            // fields.
            CreateEntity(fieldMapping.MainEntityName, fields, out contactId);

            //  Upload picture to Contact 
            if ("Contact".ToLower() == fieldMapping.MainEntityName.ToLower())
            {
                string attachementId = "";
                Dictionary<string, string> attachement_fields = new Dictionary<string, string>();
                // The attachment is named after the picture's file name and hangs off the new
                // contact through ParentId. With no picture set, GetFieldValue returns "" and the
                // check below skips the upload.
                attachement_fields.Add("Name", Path.GetFileName(contact.GetFieldValue(CIFieldsID.PicturePath)));
                attachement_fields.Add("ParentId", contactId);
                if (BRAROZO.Common.Tools.NotNullAndNotEmpty(contact.GetFieldValue(CIFieldsID.PicturePath)))
                {
                    // The whole file is read into memory and sent Base64-encoded as the attachment
                    // body.
                    attachement_fields.Add("Body", BRAROZO.Common.Tools.FileToBase64(contact.GetFieldValue(CIFieldsID.PicturePath)));
                    CreateEntity("Attachment", attachement_fields, out attachementId);
                }
            }
        }
        #endregion

        #region Create_custom_entity
        /// <summary>
        /// Creates a deployed custom object with read/write sharing and a 100-character text Name
        /// field, unless one with the suffixed name already exists. Existence is checked by listing
        /// every object name, not through the cache.
        /// </summary>
        private void Create_custom_entity_metadata(string name, string description, string label, string pluralLabel)
        {
            Trace.WriteLine("In Create_custom_entity_metadata with name = " + name);

            name = co_suffix(name);
           
            if (null == find_custom_entity_metadata(name))
            { 
                global::Salesforce.sforceMetadata.CustomObject entity = new global::Salesforce.sforceMetadata.CustomObject();

                entity.deploymentStatus = global::Salesforce.sforceMetadata.DeploymentStatus.Deployed;
                // The XML serializer writes value-type members such as deploymentStatus only when
                // the matching Specified flag is true, so these flags are what actually send the
                // values.
                entity.deploymentStatusSpecified = true;
                entity.description = description;
                entity.fullName = name;
                entity.label = label;
                entity.pluralLabel = pluralLabel; 
                entity.sharingModel = global::Salesforce.sforceMetadata.SharingModel.ReadWrite;
                entity.sharingModelSpecified = true;

                entity.nameField = new global::Salesforce.sforceMetadata.CustomField();
                entity.nameField.type = global::Salesforce.sforceMetadata.FieldType.Text;
                entity.nameField.label = "Name";
                entity.nameField.length = 100;
                entity.nameField.lengthSpecified = true;
           
                try
                {
                    Trace.WriteLine("Creating custom entity metadata (call to sforceMetadata.create) ...");
                    global::Salesforce.sforceMetadata.SaveResult saveResult = _metadataService.createMetadata(new global::Salesforce.sforceMetadata.Metadata[] { entity })[0];
                    // A failed save throws with the object's full name; that exception is not a
                    // SoapException, so it passes the catch below unchanged.
                    if (!saveResult.success)
                        throw new BRAROZO.Common.Export.Exception(saveResult.fullName, ErrorCode.createEntity);
                }
                catch (SoapException soap_e)
                {
                    Trace.WriteLine("Catching SoapException");
                    Trace.WriteLine("An unexpected error has occurred: ");
                    Trace.Indent();
                    Trace.WriteLine("Message: " + soap_e.Message);
                    Trace.WriteLine("Error code: " + soap_e.Code);
                    Trace.WriteLine("Stack: " + soap_e.StackTrace);
                    Trace.Unindent();
                    throw soap_e;
                }   
            }
        }

        /// <summary>
        /// Appends the custom suffix "__c" unless it is already there: "Pet" becomes "Pet__c" and
        /// "Pet__c" stays as it is. The check is case-sensitive, so "Pet__C" becomes "Pet__C__c".
        /// </summary>
        private string co_suffix(string s)
        {
            if (!s.EndsWith("__c"))
                return s + "__c";
            return s;
        }

        private NameAndLabel find_custom_entity_metadata(string entity_name)
        {
            Trace.WriteLine("In find_custom_entity_metadata with entity_name = " + entity_name);

            // Compares API names exactly and case-sensitively; returns null when nothing matches.
            foreach (NameAndLabel n in _entitiesName())
                if (n.Name == entity_name)
                    return n;
            return null;            
        }
        #endregion

        #region Create_custom_entity_field

        /// <summary>
        /// Adds a 255-character text field to a custom object without checking whether the field
        /// already exists. Both names get the suffix, so name "Nick" on object "Pet" yields the
        /// full name "Pet__c.Nick__c".
        /// </summary>
        private void Create_custom_entity_field_metadata(string name, string description, string label, string customentity_name)
	    {
            Trace.WriteLine("In Create_custom_entity_field_metadata with name = " + name);

            name = co_suffix(name);
            customentity_name = co_suffix(customentity_name);

            global::Salesforce.sforceMetadata.CustomField field = new global::Salesforce.sforceMetadata.CustomField();
            field.description = description;
            field.fullName = customentity_name + "." + name;
            field.label = label;
            field.type = global::Salesforce.sforceMetadata.FieldType.Text;
            field.length = 255;
            field.lengthSpecified = true;

            try
            {
                Trace.WriteLine("Adding field to custom entity metadata (call to sforceMetadata.create) ...");
                global::Salesforce.sforceMetadata.SaveResult saveResult = _metadataService.createMetadata(new global::Salesforce.sforceMetadata.Metadata[] { field })[0];
                if (!saveResult.success)
                    throw new BRAROZO.Common.Export.Exception(saveResult.fullName, ErrorCode.createEntity);
            }
            catch (SoapException soap_e)
            {
                Trace.WriteLine("Catching SoapException");
                Trace.WriteLine("An unexpected error has occurred: ");
                Trace.Indent();
                Trace.WriteLine("Message: " + soap_e.Message);
                Trace.WriteLine("Error code: " + soap_e.Code);
                Trace.WriteLine("Stack: " + soap_e.StackTrace);
                Trace.Unindent();
                throw soap_e;
            }   
	    }
        #endregion

        #region Create_entity

        /// <summary>
        /// Creates one record of entity_name from field name/value pairs and returns its id through
        /// entity_id. Every value is sent as element text, so typing is left to the server.
        /// </summary>
        protected void CreateEntity(string entity_name, Dictionary<string, string> fields, out string entity_id)
        {
            Trace.WriteLine("In CreateEntity with entity_name = " + entity_name);

            global::Salesforce.sforce.sObject sob;
            List<global::Salesforce.sforce.sObject> l = new List<global::Salesforce.sforce.sObject>();
            sob = new global::Salesforce.sforce.sObject();
            List<XmlElement> sob_any = new List<XmlElement>();
            XmlDocument doc = new XmlDocument();
            foreach (KeyValuePair<string, string> field in fields)
            {
                // Each key becomes an XML element name, so a key that is not a valid XML name
                // makes CreateElement throw XmlException.
                XmlElement xseElem = doc.CreateElement(field.Key);
                xseElem.InnerText = field.Value;
                sob_any.Add(xseElem);
            }
            sob.type = entity_name;
            sob.Any = sob_any.ToArray();
            l.Add(sob);
            global::Salesforce.sforce.sObject[] sObjects = l.ToArray();

            // Stays null unless the save succeeds; a failed save with an empty errors array
            // returns without throwing and leaves it null.
            entity_id = null;

            global::Salesforce.sforce.SaveResult[] saveResults;
            try
            {
                Trace.WriteLine("Creating entity (call to sforce.create) ...");
                saveResults = _sforceService.create(sObjects);
            }
            catch (SoapException soap_e)
            {
                Trace.WriteLine("Catching SoapException");
                Trace.WriteLine("An unexpected error has occurred: ");
                Trace.Indent();
                Trace.WriteLine("Message: " + soap_e.Message);
                Trace.WriteLine("Error code: " + soap_e.Code);
                Trace.WriteLine("Stack: " + soap_e.StackTrace);
                Trace.Unindent();
                throw new BRAROZO.Common.Export.Exception(soap_e.Message, ErrorCode.createEntity);
            }          

            if (saveResults[0].success)
                entity_id = saveResults[0].id;
            else {
                // There were errors during the create call, go through the errors
                // array and write them to the trace.
                for (int j = 0; j < saveResults[0].errors.Length; j++) {
                    // Every path in this loop body throws, so only the first error is traced and
                    // mapped, whatever the array holds.
                    global::Salesforce.sforce.Error err = saveResults[0].errors[j];

                    Trace.WriteLine("Error code is: " + err.statusCode.ToString());
                    Trace.WriteLine("Error message: " + err.message);
                    
                    // REQUIRED_FIELD_MISSING reports the first offending field name, and
                    // duplicates and invalid email get their own codes. Anything else carries the
                    // server message under createEntity.
                    if (global::Salesforce.sforce.StatusCode.REQUIRED_FIELD_MISSING == err.statusCode)
                        throw new BRAROZO.Common.Export.Exception(err.fields[0], ErrorCode.requiredFieldMissing);
                    if (global::Salesforce.sforce.StatusCode.DUPLICATES_DETECTED == err.statusCode)
                        throw new BRAROZO.Common.Export.Exception(ErrorCode.duplicates);
                    if (global::Salesforce.sforce.StatusCode.INVALID_EMAIL_ADDRESS == err.statusCode)
                        throw new BRAROZO.Common.Export.Exception(ErrorCode.invalidEmailAddress);
                    
                    throw new BRAROZO.Common.Export.Exception(err.message, ErrorCode.createEntity);
                }
            }
        }
        #endregion

        #region Get_entity_id
        /// <summary>
        /// Returns the ids of records whose Name equals record_name_content, limited to the first
        /// batch of at most 250.
        /// </summary>
        protected IList<string> GetEntitiesId(string entity_name, string record_name_content)
        {
            Trace.WriteLine(string.Format("In GetEntityId with entity_name={0} record_name_content={1}", entity_name, record_name_content));

            List<string>            id = new List<string>();
            global::Salesforce.sforce.QueryResult             queryResult = null;

            // These query options stay on the shared service, so later queries made through it use
            // the same batch size.
            _sforceService.QueryOptionsValue = new global::Salesforce.sforce.QueryOptions();
            _sforceService.QueryOptionsValue.batchSize = 250;
            _sforceService.QueryOptionsValue.batchSizeSpecified = true;

            try
            {
                // For entity "Account" and name "O'Brien", the query is select Id from Account
                // where Account.Name='O\'Brien'. With size 0, the loop test fails before records
                // is read.
                queryResult = _sforceService.query(string.Format("select Id from {0} where {0}.Name='{1}'", entity_name, _escapeSoqlString(record_name_content)));
                // size counts every match, but records holds only this first batch.
                for (int i = 0; i < queryResult.size && i < queryResult.records.Length; ++i)
                {
                    id.Add(queryResult.records[i].Id);
                }
            }
            catch (SoapException soap_e)
            {
                Trace.WriteLine("Catching SoapException");
                Trace.WriteLine("An unexpected error has occurred: ");
                Trace.Indent();
                Trace.WriteLine("Message: " + soap_e.Message);
                Trace.WriteLine("Error code: " + soap_e.Code);
                Trace.WriteLine("Stack: " + soap_e.StackTrace);
                Trace.Unindent();
                throw new BRAROZO.Common.Export.Exception(soap_e.Message, ErrorCode.queryEntityId);
            }

            return id.AsReadOnly();
        }

        /// <summary>
        /// Backslashes are doubled before quotes are escaped, so the backslashes added for quotes
        /// are not doubled again: a\b' becomes a\\b\'. Null passes through, and string.Format then
        /// inserts nothing, giving Name=''.
        /// </summary>
        private static string _escapeSoqlString(string s)
        {
            if (null == s)
                return s;
            return s.Replace("\\", "\\\\").Replace("'", "\\'");
        }
        #endregion
    }
}
