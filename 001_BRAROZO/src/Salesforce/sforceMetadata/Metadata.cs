/*
 * Parses Metadata API SOAP response XML into the result types of this namespace through static
 * Load methods. Each Load returns a new, empty instance for null, empty or whitespace input.
 * Otherwise XmlSerializer builds the object from the text. For some types, selected fields are
 * then read again straight from the raw XML with FindXml, FindNodes and ConvertTo, and written
 * over the deserialized values. Where ConvertTo yields null, scalar fields fall back to false or
 * 0. DescribeMetadataResult also pairs each array entry with its own XML node by position, so
 * per-item values come from the matching element.
 */
using System;
using System.Web.Services;
using System.Xml.Serialization;
using System.Linq;

namespace Salesforce.sforceMetadata
{
    #pragma warning disable 1591

    // Add code to allow for NULL values
    public partial class CheckDeployStatusResult
    {
        /// <summary>
        /// Builds a deploy status from XML, then overwrites the flag and counter fields with values
        /// read directly from the text, so whatever the serializer produced for them is replaced.
        /// </summary>
        public static CheckDeployStatusResult Load(string xml)
        {
            // Returned unchanged when the input is null, empty or whitespace, leaving every field
            // at its default.
            var result = new CheckDeployStatusResult();

            if (!String.IsNullOrWhiteSpace(xml))
            {
                var serializer = new XmlSerializer(typeof(CheckDeployStatusResult));
                result = (CheckDeployStatusResult)serializer.Deserialize(xml.ToStream());
                var done = xml.FindXml("done");

                // done is true unless the element text equals "False" ignoring case: "false" gives
                // false, while "true", an empty string or a null result give true, because
                // String.Compare against null returns a non-zero value.
                result.done = String.Compare(bool.FalseString, done, StringComparison.OrdinalIgnoreCase) != 0;
                // These lines all follow one rule: a value ConvertTo cannot supply (null) becomes
                // false or 0, replacing the deserialized value rather than keeping it.
                result.ignoreWarnings = ConvertTo<bool>(xml.FindXml("ignoreWarnings")) ?? false;
                result.numberComponentErrors = ConvertTo<int>(xml.FindXml("numberComponentErrors")) ?? 0;
                result.numberComponentsDeployed = ConvertTo<int>(xml.FindXml("numberComponentsDeployed")) ?? 0;
                result.numberComponentsTotal = ConvertTo<int>(xml.FindXml("numberComponentsTotal")) ?? 0;
                result.numberTestErrors = ConvertTo<int>(xml.FindXml("numberTestErrors")) ?? 0;
                result.numberTestsCompleted = ConvertTo<int>(xml.FindXml("numberTestsCompleted")) ?? 0;
                result.numberTestsTotal = ConvertTo<int>(xml.FindXml("numberTestsTotal")) ?? 0;
                result.rollbackOnError = ConvertTo<bool>(xml.FindXml("rollbackOnError")) ?? false;
                result.runTestsEnabled = ConvertTo<bool>(xml.FindXml("runTestsEnabled")) ?? false;
            }

            return result;
        }
    }

    public partial class DescribeMetadataResult
    {
        /// <summary>
        /// Deserializes the describe result and re-reads its top-level scalars from the text. It
        /// then fills each metadata object, and each value type's fields, from that item's own XML
        /// node.
        /// </summary>
        public static DescribeMetadataResult Load(string xml)
        {
            var result = new DescribeMetadataResult();

            if (!String.IsNullOrWhiteSpace(xml))
            {
                var serializer = new XmlSerializer(typeof(DescribeMetadataResult));
                result = (DescribeMetadataResult)serializer.Deserialize(xml.ToStream());
                result.organizationNamespace = xml.FindXml("organizationNamespace");
                result.partialSaveAllowed = ConvertTo<bool>(xml.FindXml("partialSaveAllowed")) ?? false;
                result.testRequired = ConvertTo<bool>(xml.FindXml("testRequired")) ?? false;

                // The per-object pass runs only when deserialization produced a non-empty array.
                // Entries are matched to metadataObjects nodes by position: the first array
                // element reads the first node, and so on. The node list must therefore be at
                // least as long as the array.
                if (result.metadataObjects != null && result.metadataObjects.Any())
                {
                    var metadataObjectNodes = xml.FindNodes("metadataObjects");
                    var nodeIndex = 0;
                    foreach (var metadataObject in result.metadataObjects)
                    {
                        // Each object's values are read from its own metadataObjects node.
                        var objectXml = metadataObjectNodes[nodeIndex++].OuterXml;
                        // childXmlNames is rebuilt from every childXmlNames child node of this
                        // object's element, converted to strings with the metadata namespace.
                        metadataObject.childXmlNames = objectXml.FindNodes("childXmlNames").ToStringArray("http://soap.sforce.com/2006/04/metadata");
                        metadataObject.directoryName = objectXml.FindXml("directoryName");
                        metadataObject.inFolder = ConvertTo<bool>(objectXml.FindXml("inFolder")) ?? false;
                        metadataObject.metaFile = ConvertTo<bool>(objectXml.FindXml("metaFile")) ?? false;
                        metadataObject.suffix = objectXml.FindXml("suffix");
                        metadataObject.xmlName = objectXml.FindXml("xmlName");
                    }
                }

                // Value types are paired the same way: the n-th valueTypes entry reads only the
                // valueTypeFields found under the n-th valueTypes node.
                if (result.valueTypes != null && result.valueTypes.Any())
                {
                    // Created once, before the loops, and reused for every field of every value
                    // type.
                    var serializerValueTypeComparison = new XmlSerializer(typeof(ValueTypeComparison));

                    var valueTypeNodes = xml.FindNodes("valueTypes");
                    var valueTypeNodeIndex = 0;
                    foreach (var valueType in result.valueTypes)
                    {
                        // Each value type gets only the valueTypeFields of its own valueTypes node.
                        var valueTypeFields = valueTypeNodes[valueTypeNodeIndex++].OuterXml.FindNodes("valueTypeFields");

                        if (valueTypeFields != null && valueTypeFields.Any())
                        {
                            // The array is replaced with one slot per valueTypeFields node, so its
                            // length follows the XML rather than what the serializer read. Slots
                            // whose node holds no ValueTypeComparison element stay null.
                            valueType.valueTypeFields = new System.Xml.Serialization.IXmlSerializable[valueTypeFields.Length];

                            for (var valueTypeIndex = 0; valueTypeIndex < valueTypeFields.Length; valueTypeIndex++)
                            {
                                ValueTypeComparison valueTypeComparison = null;
                                // InnerXml is the content of the field node without its own tags,
                                // so the reader below starts at the field's child elements.
                                var valueTypeField = valueTypeFields[valueTypeIndex].InnerXml;

                                using (var reader = System.Xml.XmlReader.Create(valueTypeField.ToStream()))
                                {
                                    var haveOne = false;

                                    // Scans the elements of one field. Only an element named
                                    // ValueTypeComparison is deserialized; any other element falls
                                    // through both switches and is passed over.
                                    while (reader.Read())
                                    {
                                        switch (reader.NodeType)
                                        {
                                            case (System.Xml.XmlNodeType.Element):
                                                if (haveOne)
                                                {
                                                    reader.Skip();
                                                    break;
                                                }

                                                switch (reader.Name)
                                                {
                                                    case ("ValueTypeComparison"):
                                                        // Deserialize consumes the whole element from the
                                                        // reader. If several such elements occur, each
                                                        // overwrites the variable and the last one read is
                                                        // kept.
                                                        valueTypeComparison = (ValueTypeComparison)serializerValueTypeComparison.Deserialize(reader);

                                                        if (valueTypeComparison != null)
                                                        {
                                                            // The comparison's text fields and flags are then
                                                            // taken from the field's XML. A missing or
                                                            // unconvertible boolean becomes false, and minOccurs
                                                            // becomes 0.
                                                            valueTypeComparison.errorMessage = valueTypeField.FindXml("errorMessage");
                                                            valueTypeComparison.fieldName = valueTypeField.FindXml("fieldName");
                                                            valueTypeComparison.foreignKeyDomain = valueTypeField.FindXml("foreignKeyDomain");
                                                            valueTypeComparison.isFilterable = ConvertTo<bool>(valueTypeField.FindXml("isFilterable")) ?? false;
                                                            valueTypeComparison.isForeignKey = ConvertTo<bool>(valueTypeField.FindXml("isForeignKey")) ?? false;
                                                            valueTypeComparison.isNameField = ConvertTo<bool>(valueTypeField.FindXml("isNameField")) ?? false;
                                                            valueTypeComparison.minOccurs = ConvertTo<int>(valueTypeField.FindXml("minOccurs")) ?? 0;
                                                        }

                                                        break;
                                                }

                                                break;
                                        }
                                    }
                                }

                                // Writes the slot only when a comparison was found, so fields
                                // without one keep the null set by the array allocation.
                                if (valueTypeComparison != null)
                                    valueType.valueTypeFields[valueTypeIndex] = valueTypeComparison;
                            }
                        }
                    }
                }
            }

            return result;
        }
    }

    public partial class MetadataContainer
    {
        /// <summary>
        /// Plain deserialization with no fields re-read from the text; blank input yields an empty
        /// container.
        /// </summary>
        public static MetadataContainer Load(string xml)
        {
            var result = new MetadataContainer();

            if (!String.IsNullOrWhiteSpace(xml))
            {
                var serializer = new XmlSerializer(typeof(MetadataContainer));
                result = (MetadataContainer)serializer.Deserialize(xml.ToStream());
            }

            return result;
        }
    }

    public partial class RetrieveResult
    {
        public static RetrieveResult Load(string xml)
        {
            var result = new RetrieveResult();

            if (!String.IsNullOrWhiteSpace(xml))
            {
                var serializer = new XmlSerializer(typeof(RetrieveResult));
                result = (RetrieveResult)serializer.Deserialize(xml.ToStream());
                // zipFile is decoded from the base64 text of the zipFile element.
                // Convert.FromBase64String throws ArgumentNullException for null and
                // FormatException for text that is not valid base64, so a response without a
                // usable zipFile makes Load throw.
                result.zipFile = Convert.FromBase64String(xml.FindXml("zipFile"));
            }

            return result;
        }
    }

    public partial class Scontrol
    {
        public static Scontrol Load(string xml)
        {
            var result = new Scontrol();

            if (!String.IsNullOrWhiteSpace(xml))
            {
                var serializer = new XmlSerializer(typeof(Scontrol));
                result = (Scontrol)serializer.Deserialize(xml.ToStream());
                // encodingKey is replaced by whatever ConvertTo<Key> returns for the encodingKey
                // element text; unlike the boolean and integer fields, no fallback is applied.
                result.encodingKey = ConvertTo<Key>(xml.FindXml("encodingKey"));
            }

            return result;
        }
    }

    public partial class UpsertResult
    {
        /// <summary>
        /// Only deserializes, with no fields re-read; a null, empty or whitespace string returns a
        /// new default instance.
        /// </summary>
        public static UpsertResult Load(string xml)
        {
            var result = new UpsertResult();

            if (!String.IsNullOrWhiteSpace(xml))
            {
                var serializer = new XmlSerializer(typeof(UpsertResult));
                result = (UpsertResult)serializer.Deserialize(xml.ToStream());
            }

            return result;
        }
    }

    public partial class DeleteResult
    {
        /// <summary>
        /// Same plain pattern: deserialization alone decides every field, and blank input gives a
        /// default instance.
        /// </summary>
        public static DeleteResult Load(string xml)
        {
            var result = new DeleteResult();

            if (!String.IsNullOrWhiteSpace(xml))
            {
                var serializer = new XmlSerializer(typeof(DeleteResult));
                result = (DeleteResult)serializer.Deserialize(xml.ToStream());
            }

            return result;
        }
    }

    public partial class CreateResultWithXMLGenerationError
    {
        /// <summary>
        /// Deserializes the whole object in one step; nothing is re-read from the raw text
        /// afterwards.
        /// </summary>
        public static CreateResultWithXMLGenerationError Load(string xml)
        {
            var result = new CreateResultWithXMLGenerationError();

            if (!String.IsNullOrWhiteSpace(xml))
            {
                var serializer = new XmlSerializer(typeof(CreateResultWithXMLGenerationError));
                result = (CreateResultWithXMLGenerationError)serializer.Deserialize(xml.ToStream());
            }

            return result;
        }
    }

    public partial class ReadWithXMLGenerationErrorResult
    {
        /// <summary>
        /// Blank input short-circuits to a new instance; anything else is handed to XmlSerializer
        /// as is.
        /// </summary>
        public static ReadWithXMLGenerationErrorResult Load(string xml)
        {
            var result = new ReadWithXMLGenerationErrorResult();

            if (!String.IsNullOrWhiteSpace(xml))
            {
                var serializer = new XmlSerializer(typeof(ReadWithXMLGenerationErrorResult));
                result = (ReadWithXMLGenerationErrorResult)serializer.Deserialize(xml.ToStream());
            }

            return result;
        }
    }

    public partial class UpdateResultWithXMLGenerationError
    {
        /// <summary>
        /// Mirrors the other plain loaders: one XmlSerializer call, no per-field overrides.
        /// </summary>
        public static UpdateResultWithXMLGenerationError Load(string xml)
        {
            var result = new UpdateResultWithXMLGenerationError();

            if (!String.IsNullOrWhiteSpace(xml))
            {
                var serializer = new XmlSerializer(typeof(UpdateResultWithXMLGenerationError));
                result = (UpdateResultWithXMLGenerationError)serializer.Deserialize(xml.ToStream());
            }

            return result;
        }
    }

    #pragma warning restore 1591
}
