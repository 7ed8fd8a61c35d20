using System;
using System.Collections.Generic;

using BRAROZO.Solnevio.Data;

namespace BRAROZO.Solnevio.Export
{
    public class EntityAndFieldName
    {
        public string EntityName;
        public string FieldName;
        public EntityAndFieldName(string entityName, string fieldName)
        {
            EntityName = entityName;
            FieldName = fieldName;
        }
    }

    /// <summary>
    /// Link in a relationship entity to another entity: link
    /// </summary>
    public class Link
    {
        /// <summary>
        /// Child in a relationship (1:n, n:n)
        /// </summary>
        private EntityAndFieldName _child;

        private string _parentEntityName;

        public Link(EntityAndFieldName child, string parentEntityName)
        {
            _child = child;
            _parentEntityName = parentEntityName;
        }

        public EntityAndFieldName Child
        {
            get { return _child; }
        }

        public string ParentEntityName
        {
            get { return _parentEntityName; }
        }
    }

    public class FieldMapping
    {
        private string _mainEntityName = null;

        /// <summary>
        /// Mapping Salesforce fields <=> Cardiris CIFieldsID
        /// key -> cardirisCIFieldsID, value -> list fields concerned
        /// </summary>
        private Dictionary<CIFieldsID, List< EntityAndFieldName>> _mapping 
            = new Dictionary<CIFieldsID,List<EntityAndFieldName>>();

        /// <summary>
        /// Links with the parents of this main entity.
        /// Example: If the MainEntity is Contact, this list will contain the link to AccountId
        /// (AccountId is the pointer to the parent entity Account)
        /// </summary>
        private List<Link> _linksToParents = new List<Link>();

        /// <summary>
        /// Links with the children of this main entity
        /// Example: If the MainEntity is Case, this dictionary will contain the link to CaseComment.ParentId
        /// (CaseComment.ParentId is a pointer to the detail entity Case)
        /// </summary>
        private List<Link> _linksFromChildren = new List<Link>();

        public FieldMapping(string MainEntityName)
        {
            _mainEntityName = MainEntityName;
        }

        /// <summary>
        /// Keeps each id's list free of duplicate entity/field pairs; one id can map to several
        /// fields, on the same or on different entities.
        /// </summary>
        public void Add(CIFieldsID id, EntityAndFieldName entityAndFieldName)
        {
            if (_mapping.ContainsKey(id))
            {
                bool found = false;
                foreach (EntityAndFieldName currentEntAndFn in _mapping[id])
                {
                    // Entity and field names are compared case-insensitively, so a pair differing
                    // only in case is treated as a duplicate and not added again.
                    if(currentEntAndFn.FieldName.ToLower() == entityAndFieldName.FieldName.ToLower()
                        && currentEntAndFn.EntityName.ToLower() == entityAndFieldName.EntityName.ToLower())
                    { found = true; }
                }

                if (!found) { _mapping[id].Add(entityAndFieldName); }
            }
            else
            {
                // First mapping for this id creates its list, so every key in _mapping always
                // holds at least one pair.
                List<EntityAndFieldName> entityAndFieldNames = new List<EntityAndFieldName>();
                entityAndFieldNames.Add(entityAndFieldName);
                _mapping[id] = entityAndFieldNames;
            }
        }

        public void AddParent(string MainEntityFieldName, string parentEntityName)
        {
            // The child side of a parent link is always a field of the main entity, for example
            // Contact.AccountId pointing to Account.
            _linksToParents.Add(new Link(new EntityAndFieldName(_mainEntityName, MainEntityFieldName), parentEntityName));
        }

        public void AddChild(EntityAndFieldName entAndFn)
        {
            // The parent side of a child link is always the main entity, for example
            // CaseComment.ParentId pointing to Case.
            _linksFromChildren.Add(new Link(entAndFn, _mainEntityName));
        }

        /// <summary>
        /// Gets the link with a parent entity
        /// </summary>
        /// <param name="outlink">
        /// The link object if found, else NULL</param>
        public bool GetLinkToAParent(string parentEntityName, out Link outlink)
        {
            // Only the first link to the given parent is returned, compared case-insensitively;
            // outlink is null when false is returned.
            foreach (Link alink in _linksToParents)
            {
                if (alink.ParentEntityName.ToLower() == parentEntityName.ToLower())
                {
                    outlink = alink;
                    return true;
                }
            }
            outlink = null;
            return false;
        }

        public bool GetLinkFromAChild(string childentityName, out Link outlink)
        {
            foreach (Link alink in _linksFromChildren)
            {
                // Matches on the child entity name only, case-insensitively; the first matching
                // link wins.
                if (alink.Child.EntityName.ToLower() == childentityName.ToLower())
                {
                    outlink = alink;
                    return true;
                }
            }
            outlink = null;
            return false;
        }

        /// <summary>
        /// Get the CIFieldsID mapped to this field
        /// </summary>
        public bool GetCardirisField(EntityAndFieldName entityAndFieldName, ref CIFieldsID id)
        {
            // Returns the first id whose list holds the pair, matched case-insensitively;
            // dictionary order decides which id wins when several ids map to the same field.
            foreach (KeyValuePair<CIFieldsID, List<EntityAndFieldName>> kvp in _mapping)
            {
                foreach(EntityAndFieldName currentEntAndFn in kvp.Value)
                {
                    if (entityAndFieldName.EntityName.ToLower() == currentEntAndFn.EntityName.ToLower()
                      && entityAndFieldName.FieldName.ToLower() == currentEntAndFn.FieldName.ToLower())
                    {
                        id = kvp.Key;
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Gets the fields mapped to a CIFieldsID
        /// </summary>
        public IList<EntityAndFieldName> GetMappingByCIFieldID(CIFieldsID id)
        {
            // Throws KeyNotFoundException when the id was never added; callers should pass ids
            // taken from GetMappedCIFields.
            return _mapping[id].AsReadOnly();
        }

        /// <summary>
        /// Gets all Cardiris fields mapped on entityName entity.
        /// </summary>
        public IList<CIFieldsID> GetMappedCIFields(string entityName)
        {
            // An id is added once, even when it is mapped to two fields of the same entity.
            List<CIFieldsID> lstResult = new List<CIFieldsID>();

            foreach (KeyValuePair<CIFieldsID, List<EntityAndFieldName>> kvp in _mapping)
            {
                foreach (EntityAndFieldName currentEntAndFn in kvp.Value)
                {
                    if (currentEntAndFn.EntityName.ToLower() == entityName.ToLower())
                    {
                        lstResult.Add(kvp.Key);
                        break;
                    }
                }
            }
            return lstResult;
        }

        /// <summary>
        /// Gets the parents of mainEntity
        /// </summary>
        public IList<string> GetParents()
        {
            List<string> lstParents = new List<string>();

            foreach (Link currentLink in _linksToParents)
            {
                // Links from AddParent always have the main entity as child, so this filter keeps
                // all of them unless the main entity name differs only by something other than
                // case.
                if (_mainEntityName.ToLower() == currentLink.Child.EntityName.ToLower())
                {
                    lstParents.Add(currentLink.ParentEntityName);
                }
            }
            return lstParents.AsReadOnly();
        }

        /// <summary>
        /// Gets the children of mainEntity
        /// </summary>
        public IList<string> GetChildren()
        {
            List<string> lstChildren = new List<string>();

            foreach (Link currentLink in _linksFromChildren)
            {
                // AddChild always sets the parent to the main entity, so every added child link
                // passes this check.
                if (_mainEntityName.ToLower() == currentLink.ParentEntityName.ToLower())
                {
                    lstChildren.Add(currentLink.Child.EntityName);
                }
            }
            return lstChildren.AsReadOnly();
        }
                   

        /// <summary>
        /// Returns the dictionary FieldName - FieldValue
        /// </summary>
        public Dictionary<string, string> FieldNameFielValue_By_Entity_Name(Contact contact, FieldMapping fieldMapping, string entityName)
        {
            Dictionary<string, string> dicFieldNameValue = new Dictionary<string, string>();

            //Loop on CIFieldsID mapped to Contact fields...
            foreach (CIFieldsID cifId in fieldMapping.GetMappedCIFields(entityName))
            {
                //Fill the dictionary with the value and fields concerned...
                foreach (EntityAndFieldName entAndFn in fieldMapping.GetMappingByCIFieldID(cifId))
                {
                    // Two ids mapped to the same field make Add throw ArgumentException for an
                    // existing key; the keys are case-sensitive here although matching elsewhere
                    // is not.
                    if (entAndFn.EntityName.ToLower() == entityName.ToLower())
                    { 
                        // Reads values from the contact, and works on the fieldMapping argument,
                        // not on this instance.
                        dicFieldNameValue.Add(entAndFn.FieldName, contact.GetFieldValue(cifId)); 
                    }
                }
            }

            return dicFieldNameValue;
        }

        public string MainEntityName
        {
            get { return _mainEntityName; }
        }
    }
}
