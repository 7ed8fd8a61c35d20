using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;

namespace Salesforce.sforceMetadata
{
    /// <summary>
    /// Reads values straight from the text of a Metadata API reply, for the Load methods.
    /// </summary>
    public static class XmlHelpers
    {
        public static Stream ToStream(this string xml)
        {
            return new MemoryStream(Encoding.UTF8.GetBytes(xml));
        }

        /// <summary>
        /// The elements of the reply with this local name, whatever their namespace, in document order.
        /// </summary>
        public static XmlNode[] FindNodes(this string xml, string name)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(xml);
            return doc.SelectNodes("//*[local-name()='" + name + "']").Cast<XmlNode>().ToArray();
        }

        /// <summary>
        /// The text of the first element with this local name, or null when there is none.
        /// </summary>
        public static string FindXml(this string xml, string name)
        {
            XmlNode node = xml.FindNodes(name).FirstOrDefault();
            return node == null ? null : node.InnerText;
        }

        /// <summary>
        /// The text of the nodes that lie in the namespace ns.
        /// </summary>
        public static string[] ToStringArray(this XmlNode[] nodes, string ns)
        {
            return nodes.Where(n => n.NamespaceURI == ns).Select(n => n.InnerText).ToArray();
        }
    }

    /// <summary>
    /// Base of the types whose Load methods convert the reply's text.
    /// </summary>
    public abstract class MetadataBase
    {
        /// <summary>
        /// The value of the text as T, or null when it is missing or not a T.
        /// </summary>
        protected static T? ConvertTo<T>(string value) where T : struct
        {
            if (String.IsNullOrWhiteSpace(value))
                return null;
            try
            {
                if (typeof(T).IsEnum)
                    return (T)Enum.Parse(typeof(T), value.Replace("-", ""), true);
                return (T)Convert.ChangeType(value.Trim(), typeof(T), CultureInfo.InvariantCulture);
            }
            catch (Exception e) when (e is FormatException || e is ArgumentException || e is OverflowException)
            {
                return null;
            }
        }
    }
}
