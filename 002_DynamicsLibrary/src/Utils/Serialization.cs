/*
 * Serializes an object of the static type T to an XML string with XmlSerializer; properties marked
 * XmlIgnore are left out.
 */
using System.IO;
using System.Text;
using System.Xml.Serialization;

namespace DynamicsLibrary.Utils
{
    internal static class Serialization
    {
        public static string SerializeToXml<T>(T obj)
        {
            var builder = new StringBuilder();
            // StringWriter reports UTF-16, so the XML declaration in the result names utf-16 as
            // its encoding.
            var sw = new StringWriter(builder);
            var xmlSerializer = new XmlSerializer(typeof(T));
            xmlSerializer.Serialize(sw, obj);
            return builder.ToString();
        }
    }
}
