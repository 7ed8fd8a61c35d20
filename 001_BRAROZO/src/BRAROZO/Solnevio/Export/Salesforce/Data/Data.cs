/*
 * Immutable descriptions of a remote schema. NameAndLabel pairs an API name with a display label,
 * and Field adds a length, the names of the entities it refers to and a writable flag. Entity
 * groups fields under a name and is filled only through AddField.
 */
using System.Collections.Generic;

namespace BRAROZO.Solnevio.Export.Salesforce.Data
{
    public class NameAndLabel
    {
        /// <summary>
        /// Label defaults to an empty string, so DisplayName of such a field is empty rather than
        /// null.
        /// </summary>
        public NameAndLabel(string name)
        {
            _name = name;
            _label = "";
        }

        public NameAndLabel(string name, string label)
        {
            _name = name;
            _label = label;
        }

        private readonly string         _name;
        public string Name { get { return _name; } }

        private readonly string         _label;
        public string Label { get { return _label; } }
    }

    public class Field
    {        
        public Field(NameAndLabel name_and_label, int length, string[] referencesToEntityNames, bool isWritable)
        {
            _name_and_label = name_and_label;
            _length = length;
            _referencesToEntityNames = referencesToEntityNames;
            _isWritable = isWritable;
        }

        private readonly NameAndLabel               _name_and_label;
        public NameAndLabel Name { get { return _name_and_label; } }

        private readonly int                        _length;
        public int Length { get { return _length; } }

        private readonly string[]                         _referencesToEntityNames;
        public string[] ReferencesToEntityNames { get { return _referencesToEntityNames; } }

        /// <summary>
        /// True only for a field whose API name is exactly "Name", compared case-sensitively.
        /// </summary>
        public bool RecordName { get { return "Name" == _name_and_label.Name; } }
        public string DisplayName { get { return _name_and_label.Label; } }
        /// <summary>
        /// A null reference list marks a plain field; any array, even an empty one, makes the field
        /// count as a foreign key.
        /// </summary>
        public bool IsForeignKey { get { return (null != _referencesToEntityNames); } }
        
        private readonly bool _isWritable;
        public bool IsWritable { get { return _isWritable; } }
    }

    public class Entity
    {
        public Entity(NameAndLabel name_and_label)
        {
            _name_and_label = name_and_label;
            _fields = new List<Field>();
        }

        private readonly NameAndLabel               _name_and_label;
        public NameAndLabel NameAndLabel { get { return _name_and_label; } }

        private readonly List<Field>                _fields;
        /// <summary>
        /// Returns a read-only wrapper over the live list, so later AddField calls show through it.
        /// </summary>
        public IList<Field> Fields { get { return _fields.AsReadOnly(); } }

        public void AddField(Field f)
        {
            _fields.Add(f);
        }

        public bool IsParent()
        {
            return false;
        }
    }
}
