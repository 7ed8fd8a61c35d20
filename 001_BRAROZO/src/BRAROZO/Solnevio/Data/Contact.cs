/*
 * Holds one contact's field values keyed by field ID, plus a list of categories and custom
 * key/value pairs. The constructor fixes the options: an optional default group, which becomes the
 * first category and the prefix of later ones, and whether categories and custom fields are folded
 * into the Notes value. GetFieldValue rebuilds that Notes text on every call from the current
 * lists, so entries added later still appear and the stored note itself is never changed.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;

using BRAROZO.Common;

namespace BRAROZO.Solnevio.Data
{
    /// <summary>
    /// An immutable key/value pair; a default-constructed instance has null Key and Value.
    /// </summary>
    public struct CustomField
    {
        public CustomField(string key, string value)
        {
            _key = key;
            _value = value;
        }

        private string     _key;
        public string Key
        {
            get { return _key; }
        }

        private string     _value;
        public string Value
        {
            get { return _value; }
        }
    }

    public class Contact
    {
        public Contact(string defaultSolnevioGroup, bool concatCategoriesWithNote, bool concatCustomFieldsWithNote, string strCategoryTranslated, string strCustomFieldTranslated)
        {
            // A group made only of whitespace counts as none, so no category is seeded and
            // AddCategory stores names without a prefix.
            if (BRAROZO.Common.Tools.NotNullAndNotEmpty(defaultSolnevioGroup))
            {
                _defaultSolnevioGroup = defaultSolnevioGroup;
                _categories.Add(_defaultSolnevioGroup);
                _useDefaultGroup = true;
            }
            else
            {
                _useDefaultGroup = false;
            }
            _concatCategoriesWithNote = concatCategoriesWithNote;
            _concatCustomFieldsWithNote = concatCustomFieldsWithNote;
            _strCategoryTranslated = strCategoryTranslated;
            _strCustomFieldTranslated = strCustomFieldTranslated;
        }

        public void AddCategory(string category)
        {
            // With default group "Home", category "Friends" is stored as "Home - Friends". The
            // duplicate check is exact and case-sensitive, so a repeat is dropped but "Home -
            // friends" would be kept.
            string entry = _useDefaultGroup ? (_defaultSolnevioGroup + " - " + category) : category;
            if (false == _categories.Exists((str) => { return (str == entry); }))
            {
                _categories.Add(entry);
            }
        }

        public void SetFieldValue(CIFieldsID field, string value)
        {
            _fields[field] = value;
        }

        public void AddCustomField(CustomField cf)
        {
            // Keys are unique: the first custom field with a given key wins, and later ones with
            // that key are ignored even if their values differ.
            if (false == _customFields.Exists((CustomField c) => { return c.Key == cf.Key; }))
            {
                _customFields.Add(cf);
            }
        }

        private string                                          _defaultSolnevioGroup;
        private string                                          _strCategoryTranslated;
        private string                                          _strCustomFieldTranslated;

        private bool                                            _useDefaultGroup;
        private bool                                            _concatCategoriesWithNote;
        private bool                                            _concatCustomFieldsWithNote;
        private List<string>                                    _categories = new List<string>();
        private List<CustomField>                               _customFields = new List<CustomField>();
        public ReadOnlyCollection<string> Categories
        {
            get { return _categories.AsReadOnly(); }
        }

        public ReadOnlyCollection<CustomField> CustomFields
        {
            get { return _customFields.AsReadOnly(); }
        }

        private Dictionary<CIFieldsID /*Field*/, string /*Value*/> _fields = new Dictionary<CIFieldsID, string>();

        public string GetFieldValue(CIFieldsID field)
        {
            // A field never set returns an empty string, even Notes, and then no category or
            // custom-field text is added.
            if (_fields.ContainsKey(field))
            {
                if (CIFieldsID.Notes == field)
                {
                    string result = _fields[field];

                    // CustomFields
                    if (true == _concatCustomFieldsWithNote && 0 < CustomFields.Count)
                    {
                        string sCf = _strCustomFieldTranslated + ":\n";
                        foreach (CustomField cf in CustomFields)
                        {
                            sCf = sCf + cf.Key + " = " + cf.Value + "\n";
                        }
                        result = sCf + "\n" + result;
                    }

                    // Categories
                    if (true == _concatCategoriesWithNote && 0 < Categories.Count)
                    {
                        string strCat = _strCategoryTranslated + ": "; 
                        int i = 0;
                        foreach (string category in Categories)
                        {
                            ++i;
                            // The last category, or the only one, ends the line with a newline;
                            // every other one is followed by a comma and a space.
                            if (1 == Categories.Count)
                                strCat = strCat + category + "\n";
                            else if (Categories.Count == i)
                                strCat = strCat + category + "\n";
                            else
                                strCat = strCat + category + ", ";
                        }
                        // Custom fields are prepended first and categories afterwards, so
                        // categories end up on top. With category "Work", custom field A=1, labels
                        // "Categories" and "Custom", and note "hi", the result is "Categories:
                        // Work\n\nCustom:\nA = 1\n\nhi".
                        result = strCat + "\n" + result;
                    }
                    return result;
                }
                else
                {
                    return _fields[field];
                }
            }
            
            return "";
        }
    }
}
